/*
 * Pairs a value with unit and a tolerance, copying both on construction and in Copy. Two datasheet
 * values are compared through the value equality of WertMitEinheit and Toleranz.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein Datenblattwert mit seiner Toleranz.
	/// </summary>
	[Serializable]
	public class TechnischerWert
	{
		public TechnischerWert() { }

		public TechnischerWert(WertMitEinheit p_Wert, Toleranz p_Toleranz)
		{
			// Either part may be null and then stays null; the others are copied so the new value
			// shares no nested instance with the arguments.
			if (p_Wert != null) Wert = p_Wert.Copy();
			if (p_Toleranz != null) Toleranz = p_Toleranz.Copy();
		}

		[XmlElement(ElementName = "WERT")]
		public WertMitEinheit Wert { get; set; }

		[XmlElement(ElementName = "TOLERANZ")]
		public Toleranz Toleranz { get; set; }

		public TechnischerWert Copy()
		{
			return new TechnischerWert(Wert, Toleranz);
		}

		public static bool Equals(TechnischerWert p_ObjA, TechnischerWert p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.Wert == p_ObjB.Wert && p_ObjA.Toleranz == p_ObjB.Toleranz;
		}

		public static bool operator ==(TechnischerWert p_ObjA, TechnischerWert p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(TechnischerWert p_ObjA, TechnischerWert p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as TechnischerWert); }

		/// <summary>
		/// Only Wert feeds the hash, so instances that differ only in tolerance share one.
		/// </summary>
		public override int GetHashCode() { return Wert == null ? 0 : Wert.GetHashCode(); }
	}
}
