/*
 * Wraps one temperature coefficient as a double written to the WERT element. Coefficients are
 * compared by exact equality of that number through Equals, == and != alike, and Copy returns a
 * separate instance.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Temperaturkoeffizient eines Wertes als absolute Änderung je Kelvin (z. B. V/K, A/K, W/K).
	/// </summary>
	[Serializable]
	public class Temperaturkoeffizient
	{
		public Temperaturkoeffizient() { }

		public Temperaturkoeffizient(double p_Wert)
		{
			Wert = p_Wert;
		}

		[XmlElement(ElementName = "WERT")]
		public double Wert { get; set; }

		public Temperaturkoeffizient Copy()
		{
			return new Temperaturkoeffizient(Wert);
		}

		public static bool Equals(Temperaturkoeffizient p_ObjA, Temperaturkoeffizient p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			// Plain double ==: -0.0 equals 0.0, and a coefficient holding NaN differs from every
			// other instance, even its own copy.
			return p_ObjA.Wert == p_ObjB.Wert;
		}

		public static bool operator ==(Temperaturkoeffizient p_ObjA, Temperaturkoeffizient p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(Temperaturkoeffizient p_ObjA, Temperaturkoeffizient p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as Temperaturkoeffizient); }

		public override int GetHashCode() { return Wert.GetHashCode(); }
	}
}
