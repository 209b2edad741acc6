/*
 * Declares a contract that returns the IWechselrichterM model, converts a string to a double with
 * a fallback default, and shows a Datenblatt for an article number in a given CultureInfo.
 */
using System.Globalization;
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IWechselrichterService
  {
    IWechselrichterM GetModel();
    double StringToDouble(string p_String, double p_Defaultvalue);
    void ZeigeDatenblatt(string p_ArtNr, CultureInfo p_Culture);
  }
}
