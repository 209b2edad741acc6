/*
 * Declares the central project store. It holds the chosen IWechselrichterM list, Land, Standort
 * and Projektname, numbered ITeilgenerator entries, the generator-site settings, the chosen Data
 * combination and an IErtrag. It also creates, opens and saves projects. Inverter and module data
 * from the Galnelio namespaces comes back in two forms: concrete database records, or the
 * interface types used for the Auslegung. Most load methods pair with a store method of the same
 * subject.
 */
using System.Collections.Generic;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.enums;
using omron.contracts.models;
using Galnelio.Artikel;
using Galnelio.Auslegung.Kombination;
using Galnelio.Interface.Elektrik;
using System;

namespace omron.contracts.services
{
  public interface IVerwaltungsService
  {

    void SpeichereWechselrichter(List<IWechselrichterM> p_Wechselrichter);
    List<IWechselrichterM> LadeWechselrichter();
    void SpeichereLand(string p_LandId);
    string LadeLand();
    void SpeichereStandort(string p_Id);
    string LadeStandort();
    void SpeichereProjektnamen(string p_Projektname);
    string LadeProjektnamen();
    ITeilgenerator LadeTeilgenerator(int p_GeneratorNummer);
    /// <summary>
    /// Returns the Teilgeneratoren in a Dictionary keyed by int. LadeTeilgenerator and both
    /// SpeicherTeilgenerator overloads also take an int p_GeneratorNummer.
    /// </summary>
    Dictionary<int, ITeilgenerator> GetTeilgeneratoren();

    void SpeicherTeilgenerator(int p_GeneratorNummer,
                               ITeilgenerator p_Generator);

    /// <summary>
    /// Overload that takes a Teilgenerator field by field instead of as a finished ITeilgenerator:
    /// Hersteller and type strings, module count, Neigung, Ausrichtung and the chosen IPvModulM.
    /// </summary>
    void SpeicherTeilgenerator(int p_GeneratorNummer,
                               string p_PvModulHersteller,
                               string p_PvModulTyp,
                               int p_PvModulAnzahl,
                               double p_Neigung,
                               double p_Ausrichtung,
                               IPvModulM p_Modul);

    /// <summary>
    /// Takes the same thirteen settings, in the same order, as
    /// IGeneratorOberflaecheService.SpeicherGeneratorStandort.
    /// </summary>
    void SpeicherGeneratorStandort(string p_Ort,
                                   bool p_PhasenschieflastBeachten,
                                   double p_ModultemperaturMin,
                                   double p_ModultemperaturMax,
                                   double p_PhasenschieflastGlobal,
                                   CosPhiArt p_CosPhiArt,
                                   double p_CosPhi,
                                   double p_LeistungsverhaeltnisMin,
                                   double p_LeistungsverhaeltnisMax,
                                   bool p_DenmarkKp100LOnly,
                                    double p_EinstrahlungsAnpassungMin,
                                   double p_EinstrahlungsAnpassungMax,
                                   double p_EinstrahlungsAnpassung);

    void SpeichereEinstrahlungsAnpassung(double p_EinstrahlungsAnpassung);

    Tuple<double, double> GetMinMaxTemperatur();

    IGeneratorStandort LadeGeneratorStandort();

    /// <summary>
    /// Both save methods return a nullable bool, so callers must handle null as well as true and
    /// false.
    /// </summary>
    bool? SpeichereProjekt();

    bool? SpeichereProjektUnter();

    // ReSharper disable once InconsistentNaming
    void OeffneProjekt();

    // ReSharper disable once InconsistentNaming
    void OeffneProjekt(string p_FileName);

    void NeuesProjekt();

    /// <summary>
    /// Returns IWechselrichter interfaces. The overload taking a list of ArtikelNummern strings
    /// narrows the input, while GetWechselrichterDatenbank returns concrete Wechselrichter records
    /// instead.
    /// </summary>
    List<IWechselrichter> GetAuslegungsWechselrichter();
    List<Wechselrichter> GetWechselrichterDatenbank();
    /// <summary>
    /// Takes a generator number as Int32 and returns one IPVModul, whereas GetPvModulDatenbank
    /// returns a list of concrete PVModul records.
    /// </summary>
    IPVModul GetAuslegungsPvModul(Int32 p_Generatornummer);
    List<PVModul> GetPvModulDatenbank();
    List<IWechselrichter> GetAuslegungsWechselrichter(List<String> p_ArtikelNummern);
    String OpenUrl(String p_Url);
    void DatenbankenNeuladen();

    /// <summary>
    /// SpeicherAuslegung and LadeAuslegung store and return one Data combination; SpeichereErtrag
    /// and LadeErtrag do the same for one IErtrag.
    /// </summary>
    void SpeicherAuslegung(Data p_Kombination);
    Data LadeAuslegung();
    void SpeichereErtrag(IErtrag p_Ertrag);
    IErtrag LadeErtrag();

    /// <summary>
    /// p_Force defaults to false. The user module list comes back inside an IAntwortObjekt, and the
    /// matching save takes the whole list and returns a non-generic IAntwortObjekt.
    /// </summary>
    IAntwortObjekt<List<IPvModulM>> GetBenutzerPvModulDatenbank(bool p_Force = false);
    IAntwortObjekt SpeichereBenutzerPvModulDatenbank(List<IPvModulM> p_Module);
    
    //Dialogs
    bool SpeichernNachfrage();
  }
}
