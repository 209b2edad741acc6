/*
 * Holds an article's length, width and height as measured values, compared by value and copied
 * through the constructor, which passes each non-null dimension through its Copy method.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Außenmaße eines Artikels.
	/// </summary>
	[Serializable]
	public class Abmessung
	{
		public Abmessung() { }

		public Abmessung(WertMitEinheit p_Laenge, WertMitEinheit p_Breite, WertMitEinheit p_Hoehe)
		{
			if (p_Laenge != null) Laenge = p_Laenge.Copy();
			if (p_Breite != null) Breite = p_Breite.Copy();
			if (p_Hoehe != null) Hoehe = p_Hoehe.Copy();
		}

		[XmlElement(ElementName = "LAENGE")]
		public WertMitEinheit Laenge { get; set; }

		[XmlElement(ElementName = "BREITE")]
		public WertMitEinheit Breite { get; set; }

		[XmlElement(ElementName = "HOEHE")]
		public WertMitEinheit Hoehe { get; set; }

		public Abmessung Copy()
		{
			return new Abmessung(Laenge, Breite, Hoehe);
		}

		public static bool Equals(Abmessung p_ObjA, Abmessung p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// All three dimensions take part, so a changed width alone makes two sets of
			// dimensions unequal.
			return p_ObjA.Laenge == p_ObjB.Laenge && p_ObjA.Breite == p_ObjB.Breite && p_ObjA.Hoehe == p_ObjB.Hoehe;
		}

		public static bool operator ==(Abmessung p_ObjA, Abmessung p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Abmessung p_ObjA, Abmessung p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Abmessung); }

		/// <summary>
		/// Only the length feeds the hash, and a null length gives 0.
		/// </summary>
		public override int GetHashCode() { return Laenge == null ? 0 : Laenge.GetHashCode(); }
	}
}
