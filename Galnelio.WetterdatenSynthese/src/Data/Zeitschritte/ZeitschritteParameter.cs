/*
 * Adds no members; it only ties Parameter to IZeitschritteParameter.
 */
namespace Galnelio.WetterdatenSynthese.Data.Zeitschritte
{
	public class ZeitschritteParameter : Parameter, Interface.Zeitschritte.IZeitschritteParameter
	{
	}
}
