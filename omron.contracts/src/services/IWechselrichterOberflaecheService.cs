/*
 * Declares the Wechselrichter selection screen. It lists IWechselrichterVm entries and filter view
 * models for a Standort id, gets and sets the current filter, and stores the selected view models.
 * LadeWechselrichter returns models, IWechselrichterM, not view models.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using omron.contracts.antwort;
using omron.contracts.models;
using omron.contracts.viewmodels;

namespace omron.contracts.services
{
  public interface IWechselrichterOberflaecheService
  {
    IWechselrichterOberflaecheM GetModel();
    IAntwortObjekt<ObservableCollection<IWechselrichterVm>> GetWechselrichter(string p_StandortId);
    void SpeicherAusgewaehlteWechselrichter(List<IWechselrichterVm> p_WechselrichterListe);
    List<IWechselrichterM> LadeWechselrichter();
    ObservableCollection<IWechselrichterFilterVm> LadeWechselrichterFilter(string p_StandortId);
    IWechselrichterFilterVm GetCurrentWechselrichterFilter();
    void SetCurrentWechselrichterFilter(IWechselrichterFilterVm p_WechselrichterFilterVm);
  }
}
