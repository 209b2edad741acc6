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

		public HaeufigkeitenRueckgabe()
		{
			// Both arrays have the same fixed length of 1230, so one index addresses matching
			// entries in each.
			Temperatur = new double[1230];
			Einstrahlungshaeufigkeit = new int[1230];
		}

		#endregion
	}
}
