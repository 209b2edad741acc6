/*
 * Holds upper and lower deviation as WertMitEinheit values, either of which may be null, and
 * copies both on construction and in Copy. Tolerances are compared side by side using the
 * value-and-unit equality of WertMitEinheit.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Zulässige Abweichung eines Wertes nach oben (Plus) und unten (Minus).
	/// </summary>
	[Serializable]
	public class Toleranz
	{
		public Toleranz() { }

		public Toleranz(WertMitEinheit p_Plus, WertMitEinheit p_Minus)
		{
			if (p_Plus != null) Plus = p_Plus.Copy();
			if (p_Minus != null) Minus = p_Minus.Copy();
		}

		[XmlElement(ElementName = "PLUS")]
		public WertMitEinheit Plus { get; set; }

		[XmlElement(ElementName = "MINUS")]
		public WertMitEinheit Minus { get; set; }

		public Toleranz Copy()
		{
			return new Toleranz(Plus, Minus);
		}

		public static bool Equals(Toleranz p_ObjA, Toleranz p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// Plus is compared with Plus and Minus with Minus, so +0.1/-0.2 and +0.2/-0.1 are
			// different tolerances.
			return p_ObjA.Plus == p_ObjB.Plus && p_ObjA.Minus == p_ObjB.Minus;
		}

		public static bool operator ==(Toleranz p_ObjA, Toleranz p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Toleranz p_ObjA, Toleranz p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Toleranz); }

		/// <summary>
		/// Only Plus feeds the hash; a null Plus gives 0.
		/// </summary>
		public override int GetHashCode() { return Plus == null ? 0 : Plus.GetHashCode(); }
	}
}
