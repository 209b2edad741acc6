/*
 * Holds the Haeufigkeiten results as two parallel arrays, one int slot and one double slot per
 * class.
 */
using Galnelio.WetterdatenSynthese.Interface;

namespace Galnelio.WetterdatenSynthese.Data.Haeufigkeiten
{
	public class HaeufigkeitenRueckgabe : Interface.Haeufigkeiten.IHaeufigkeitenRueckgabe
	{
		#region Implementierung IHaeufigkeitenRueckgabe

		public int[] Einstrahlungshaeufigkeit
		{
			get;
			set;
		}

		public double[] Temperatur
		{
			get;
			set;
		}

		#endregion

		#region Konstruktoren

		/// <summary>
		/// Both arrays are sized by Konstanten.AnzahlEinstrahlungsklassen and start zeroed, so
		/// callers can index them directly; the setters may replace them with arrays of another
		/// length.
		/// </summary>
		public HaeufigkeitenRueckgabe()
		{
			Temperatur = new double[Konstanten.AnzahlEinstrahlungsklassen];
			Einstrahlungshaeufigkeit = new int[Konstanten.AnzahlEinstrahlungsklassen];
		}

		#endregion
	}
}
