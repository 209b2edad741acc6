/*
 * Describes a fuse by its rated current, a WertMitEinheit that is copied on construction and by
 * Copy. Fuses are compared by the value and unit of that current.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Absicherung eines Anschlusses durch ihren Nennstrom.
	/// </summary>
	[Serializable]
	public class Sicherung
	{
		public Sicherung() { }

		public Sicherung(WertMitEinheit p_Nennstrom)
		{
			// A null current leaves Nennstrom null; two fuses without a current are equal and hash
			// to 0.
			if (p_Nennstrom != null) Nennstrom = p_Nennstrom.Copy();
		}

		[XmlElement(ElementName = "NENNSTROM")]
		public WertMitEinheit Nennstrom { get; set; }

		public Sicherung Copy()
		{
			return new Sicherung(Nennstrom);
		}

		public static bool Equals(Sicherung p_ObjA, Sicherung p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// Uses the overloaded WertMitEinheit ==, so this is a value comparison rather than a
			// reference check.
			return p_ObjA.Nennstrom == p_ObjB.Nennstrom;
		}

		public static bool operator ==(Sicherung p_ObjA, Sicherung p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Sicherung p_ObjA, Sicherung p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Sicherung); }

		public override int GetHashCode() { return Nennstrom == null ? 0 : Nennstrom.GetHashCode(); }
	}
}
