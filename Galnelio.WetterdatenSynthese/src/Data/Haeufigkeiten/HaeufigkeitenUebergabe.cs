/*
 * Bundles the Haeufigkeiten input, a parameter object and a raw-data object, behind their
 * interfaces.
 */
using Galnelio.WetterdatenSynthese.Interface.Haeufigkeiten;

namespace Galnelio.WetterdatenSynthese.Data.Haeufigkeiten
{
	public class HaeufigkeitenUebergabe : IHaeufigkeitenUebergabe
	{
		#region Implementierung IHaeufigkeitenUebergabe

		public IHaeufigkeitenParameter HaeufigkeitenParameter
		{
			get;
			set;
		}

		public Interface.IRohdaten Rohdaten
		{
			get;
			set;
		}

		#endregion

		#region Konstruktoren

		/// <summary>
		/// Both properties get fresh default objects, so neither is null after construction; other
		/// implementations can be set afterwards.
		/// </summary>
		public HaeufigkeitenUebergabe()
		{
			HaeufigkeitenParameter = new HaeufigkeitenParameter();
			Rohdaten = new Rohdaten();
		}

		#endregion
	}
}
