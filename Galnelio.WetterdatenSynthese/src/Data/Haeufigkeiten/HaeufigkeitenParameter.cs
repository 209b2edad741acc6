/*
 * Extends the shared Parameter settings with one integer, MaximaleEinstrahlung, for the
 * Haeufigkeiten interface.
 */
namespace Galnelio.WetterdatenSynthese.Data.Haeufigkeiten
{
	public class HaeufigkeitenParameter : Parameter, Interface.Haeufigkeiten.IHaeufigkeitenParameter
	{
		#region Implementierung IHaeufigkeitenParameter

		public int MaximaleEinstrahlung
		{
			set;
			get;
		}

		#endregion
	}
}
