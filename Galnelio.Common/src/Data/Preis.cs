/*
 * Holds an amount and a currency string for XML serialization and compares prices by both, the
 * amount exactly and the currency case-sensitively.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Preis eines Artikels in einer Währung.
	/// </summary>
	[Serializable]
	public class Preis
	{
		public Preis() { }

		public Preis(double p_Betrag, string p_Waehrung)
		{
			Betrag = p_Betrag;
			Waehrung = p_Waehrung;
		}

		[XmlElement(ElementName = "BETRAG")]
		public double Betrag { get; set; }

		[XmlElement(ElementName = "WAEHRUNG")]
		public string Waehrung { get; set; }

		public Preis Copy()
		{
			return new Preis(Betrag, Waehrung);
		}

		public static bool Equals(Preis p_ObjA, Preis p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// Betrag is compared as a double with ==, so amounts computed differently, such as 0.1
			// + 0.2 and 0.3, do not match.
			return p_ObjA.Betrag == p_ObjB.Betrag && p_ObjA.Waehrung == p_ObjB.Waehrung;
		}

		public static bool operator ==(Preis p_ObjA, Preis p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Preis p_ObjA, Preis p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Preis); }

		/// <summary>
		/// Only the amount feeds the hash, so 10 EUR and 10 USD share one.
		/// </summary>
		public override int GetHashCode() { return Betrag.GetHashCode(); }
	}
}
