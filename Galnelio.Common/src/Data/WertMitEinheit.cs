/*
 * Holds a number with an optional unit and gives it value semantics. The constructors, Copy and
 * Clone copy the unit through Unit.Copy, and Equals, ==, != and IEquatable all compare number and
 * unit.
 */
using System;
using System.Xml.Serialization;
using Galnelio.Typ;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein Zahlenwert mit seiner Einheit.
	/// </summary>
	[Serializable]
	public class WertMitEinheit : IEquatable<WertMitEinheit>, ICloneable
	{
		public WertMitEinheit() { }

		public WertMitEinheit(double p_Wert)
		{
			Wert = p_Wert;
		}

		public WertMitEinheit(double p_Wert, Unit p_Einheit)
		{
			Wert = p_Wert;
			if (p_Einheit != null)
			{
				Einheit = p_Einheit.Copy();
			}
		}

		/// <summary>
		/// A null source gives Wert 0 and no unit instead of throwing.
		/// </summary>
		public WertMitEinheit(WertMitEinheit p_WertMitEinheit)
		{
			if (p_WertMitEinheit != null)
			{
				Wert = p_WertMitEinheit.Wert;
				if (p_WertMitEinheit.Einheit != null)
				{
					Einheit = p_WertMitEinheit.Einheit.Copy();
				}
			}
		}

		[XmlElement(ElementName = "WERT")]
		public double Wert { get; set; }

		[XmlElement(ElementName = "EINHEIT")]
		public Unit Einheit { get; set; }

		public WertMitEinheit Copy()
		{
			return new WertMitEinheit(this);
		}

		public static bool Equals(WertMitEinheit p_ObjA, WertMitEinheit p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// Object.Equals lets two missing units match; otherwise Unit's own Equals decides.
			return p_ObjA.Wert == p_ObjB.Wert && Object.Equals(p_ObjA.Einheit, p_ObjB.Einheit);
		}

		public static bool operator ==(WertMitEinheit p_ObjA, WertMitEinheit p_ObjB)
		{
			return Equals(p_ObjA, p_ObjB);
		}

		public static bool operator !=(WertMitEinheit p_ObjA, WertMitEinheit p_ObjB)
		{
			return !Equals(p_ObjA, p_ObjB);
		}

		public override bool Equals(object obj)
		{
			return Equals(this, obj as WertMitEinheit);
		}

		public bool Equals(WertMitEinheit other)
		{
			return Equals(this, other);
		}

		public override int GetHashCode()
		{
			// Only the number feeds the hash, so 5 V and 5 A share one.
			return Wert.GetHashCode();
		}

		public object Clone()
		{
			return Copy();
		}

		public override string ToString()
		{
			// Formats the number with the current culture, so 2.5 prints as "2,5" under a German
			// culture, followed by a space and the unit's text.
			return Einheit == null ? Wert.ToString() : Wert + " " + Einheit;
		}
	}
}
