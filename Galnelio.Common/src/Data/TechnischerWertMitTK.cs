/*
 * Combines a datasheet value with an absolute temperature coefficient and derives the relative
 * coefficient from them. Both parts are copied on construction. Value and TK read the numbers,
 * with 0 for any missing part, and equality compares both parts by value.
 */
using System;
using System.Xml.Serialization;

namespace Galnelio.Common.Data
{
	/// <summary>
	/// Ein Datenblattwert (mit Toleranz) und sein Temperaturkoeffizient.
	/// </summary>
	[Serializable]
	public class TechnischerWertMitTK
	{
		public TechnischerWertMitTK() { }

		public TechnischerWertMitTK(TechnischerWert p_Wert, Temperaturkoeffizient p_Temperaturkoeffizient)
		{
			if (p_Wert != null) Wert = p_Wert.Copy();
			if (p_Temperaturkoeffizient != null) Temperaturkoeffizient = p_Temperaturkoeffizient.Copy();
		}

		[XmlElement(ElementName = "TECHNISCHER_WERT")]
		public TechnischerWert Wert { get; set; }

		[XmlElement(ElementName = "TEMPERATURKOEFFIZIENT")]
		public Temperaturkoeffizient Temperaturkoeffizient { get; set; }

		/// <summary>
		/// Der Zahlenwert (0 ohne Wert).
		/// </summary>
		public double Value
		{
			// Reads the double inside TechnischerWert.Wert and ignores its unit and tolerance.
			get { return Wert == null || Wert.Wert == null ? 0 : Wert.Wert.Wert; }
		}

		/// <summary>
		/// Der Temperaturkoeffizient je Kelvin (0 ohne Koeffizient).
		/// </summary>
		public double TK
		{
			get { return Temperaturkoeffizient == null ? 0 : Temperaturkoeffizient.Wert; }
		}

		/// <summary>
		/// Der Temperaturkoeffizient in Prozent des Wertes je Kelvin; 0 für den Wert 0.
		/// </summary>
		public double GetTK_ProzentProKlevin()
		{
			// Relative change: a value of 40 with TK -0.12 gives -0.12 / 40 * 100 = -0.3 percent
			// per kelvin. The zero check stops a division that would yield infinity or NaN.
			return Value == 0 ? 0 : TK / Value * 100.0;
		}

		public TechnischerWertMitTK Copy()
		{
			return new TechnischerWertMitTK(Wert, Temperaturkoeffizient);
		}

		public static bool Equals(TechnischerWertMitTK p_ObjA, TechnischerWertMitTK p_ObjB)
		{
			if ((object)p_ObjA == (object)p_ObjB) return true;
			if ((object)p_ObjA == null || (object)p_ObjB == null) return false;
			return p_ObjA.Wert == p_ObjB.Wert && p_ObjA.Temperaturkoeffizient == p_ObjB.Temperaturkoeffizient;
		}

		public static bool operator ==(TechnischerWertMitTK p_ObjA, TechnischerWertMitTK p_ObjB) { return Equals(p_ObjA, p_ObjB); }

		public static bool operator !=(TechnischerWertMitTK p_ObjA, TechnischerWertMitTK p_ObjB) { return !Equals(p_ObjA, p_ObjB); }

		public override bool Equals(object obj) { return Equals(this, obj as TechnischerWertMitTK); }

		/// <summary>
		/// Hashes the number only. Equal instances have equal numbers, so this agrees with Equals.
		/// </summary>
		public override int GetHashCode() { return Value.GetHashCode(); }
	}
}
