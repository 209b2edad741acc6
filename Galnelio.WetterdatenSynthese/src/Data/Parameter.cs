/*
 * Holds the settings that HaeufigkeitenParameter and ZeitschritteParameter both inherit; each
 * value is a plain auto-property with no range check or default beyond the type's own.
 */
namespace Galnelio.WetterdatenSynthese.Data
{
	public class Parameter : Interface.IParameter
	{
		#region Implementierung IParameter

		public double Ausrichtung
		{
			get;
			set;
		}

		public double Neigung
		{
			get;
			set;
		}

		public double HoeheUeberNormalNull
		{
			get;
			set;
		}

		public double Zeitzone
		{
			get;
			set;
		}

		public int Temperaturzone
		{
			get;
			set;
		}

		/// <summary>
		/// Truebungszone and TruebungFourier are set independently; nothing here keeps them
		/// consistent.
		/// </summary>
		public Truebungszone Truebungszone
		{
			get;
			set;
		}

		public FourierKoeffizienten TruebungFourier
		{
			get;
			set;
		}

		public int Zufallszahleninitialisierung
		{
			get;
			set;
		}

		public double Albedo
		{
			get;
			set;
		}
		
		#endregion
	}
}
