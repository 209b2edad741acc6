/*
 * Describes a range by two WertMitEinheit bounds, either of which may be null, and compares ranges
 * bound by bound through the value-and-unit equality of WertMitEinheit.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein zulässiger Bereich von Min bis Max.
	/// </summary>
	[Serializable]
	public class MinMAx
	{
		public MinMAx() { }

		public MinMAx(WertMitEinheit p_Min, WertMitEinheit p_Max)
		{
			// Bounds are copied so the range shares no instance with the caller, and Copy relies
			// on this to give a deep copy. The Min and Max setters do not copy.
			if (p_Min != null) Min = p_Min.Copy();
			if (p_Max != null) Max = p_Max.Copy();
		}

		[XmlElement(ElementName = "MIN")]
		public WertMitEinheit Min { get; set; }

		[XmlElement(ElementName = "MAX")]
		public WertMitEinheit Max { get; set; }

		public MinMAx Copy()
		{
			return new MinMAx(Min, Max);
		}

		public static bool Equals(MinMAx p_ObjA, MinMAx p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.Min == p_ObjB.Min && p_ObjA.Max == p_ObjB.Max;
		}

		public static bool operator ==(MinMAx p_ObjA, MinMAx p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(MinMAx p_ObjA, MinMAx p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as MinMAx); }

		public override int GetHashCode() { return Min == null ? 0 : Min.GetHashCode(); }
	}
}
