/*
 * Declares what the generator input screen can ask of its service: its model, plus loading and
 * storing the Standort id, Land id, Projektname and the full generator-site settings. Each
 * Speichere method has a matching Lade method except SpeichereEinstrahlungsAnpassung, which stores
 * one value that SpeicherGeneratorStandort also takes.
 */
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IGeneratorOberflaecheService
  {
    IGeneratorOberflaecheM GetModel();
    string LadeStandort();
    void SpeichereStandort(string p_Id);
    string LadeLand();
    void SpeichereLand(string p_LandId);
    string LadeProjektnamen();
    void SpeichereProjektnamen(string p_Projektname);
    /// <summary>
    /// Takes the thirteen site settings as separate arguments, among them EinstrahlungsAnpassung
    /// together with its own Min and Max. LadeGeneratorStandort, by contrast, returns them as one
    /// IGeneratorStandort.
    /// </summary>
    void SpeicherGeneratorStandort(string p_Ort, bool p_PhasenschieflastBeachten, double p_ModultemperaturMin,
                                   double p_ModultemperaturMax, double p_PhasenschieflastGlobal,
                                   CosPhiArt p_CosPhiArt, double p_CosPhi, double p_LeistungsverhaeltnisMin,
                                   double p_LeistungsverhaeltnisMax, bool p_DenmarkKp100LOnly,
                                   double p_EinstrahlungsAnpassungMin, double p_EinstrahlungsAnpassungMax,
                                   double p_EinstrahlungsAnpassung);
    void SpeichereEinstrahlungsAnpassung(double p_EinstrahlungsAnpassung);

    IGeneratorStandort LadeGeneratorStandort();
  }
}
