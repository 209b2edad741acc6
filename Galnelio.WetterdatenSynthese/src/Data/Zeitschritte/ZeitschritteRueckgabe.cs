/*
 * Holds the Zeitschritte results as parallel double arrays plus one scalar, MaximalerPeak.
 */
using Galnelio.WetterdatenSynthese.Interface.Zeitschritte;

namespace Galnelio.WetterdatenSynthese.Data.Zeitschritte
{
	public class ZeitschritteRueckgabe : IZeitschritteRueckgabe
	{
		#region Implementierung IZeitschritteRueckgabe

		public double[] RefkletiertSchiefeEbende
		{
			get;
			set;
		}

		public double[] DiffusSchiefeEbende
		{
			get;
			set;
		}

		public double[] GesamtSchiefeEbende
		{
			get;
			set;
		}
		
		public double[] Temperatur
		{
			get;
			set;
		}

		public double MaximalerPeak
		{
			get;
			set;
		}

		/// <summary>
		/// Returns an instance whose arrays are all null, because nothing allocates them, unlike
		/// HaeufigkeitenRueckgabe; callers must assign the arrays before indexing them.
		/// </summary>
		public static IZeitschritteRueckgabe Create()
		{
			return new ZeitschritteRueckgabe();
		}
		
		#endregion

	}
}
