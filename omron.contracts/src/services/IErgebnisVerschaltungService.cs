/*
 * Declares a contract that gives the IErgebnisVerschaltungM model, plus Umpp and Uoc as doubles
 * for a PV module, a temperature and a module count.
 */
using omron.contracts.models;
using Galnelio.Interface.Elektrik;

namespace omron.contracts.services
{
  public interface IErgebnisVerschaltungService
  {
    IErgebnisVerschaltungM GetModel();
    double GetUmpp(IPVModul p_PvModul, double p_Temperatur, int p_AnzahlModule);
    double GetUoc(IPVModul p_PvModul, double p_Temperatur, int p_AnzahlModule);
  }
}
