/*
 * Declares a contract that builds the generator model and looks up PV module Hersteller, module
 * types by Hersteller view model, single items by id or article number, and Zelltypen. It also
 * turns Hersteller and module models into view models. Every member except ResetModel wraps its
 * result in an IAntwortObjekt.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using omron.contracts.antwort;
using omron.contracts.models;
using omron.contracts.viewmodels;

namespace omron.contracts.services
{
  public interface IGeneratorService
  {
    IAntwortObjekt<IGeneratorM> GetModel();
    /// <summary>
    /// The model is passed by ref, so the implementation can put a different instance into the
    /// caller's variable.
    /// </summary>
    void ResetModel(ref IGeneratorM p_Model);
    IAntwortObjekt<ObservableCollection<IHerstellerM>> GetPvModulHersteller(bool p_Force = false);
    IAntwortObjekt<ObservableCollection<IPvModulM>> GetPvModulTypen(IHerstellerVm p_Hersteller);
    IAntwortObjekt<IHerstellerVm> GetHerstellerVm(IHerstellerM p_HerstellerM);
    IAntwortObjekt<IPvModulVm> GetModulVm(IPvModulM p_ModulM);
    IAntwortObjekt<IHerstellerM> GetHersteller(string p_HerstellerId);
    IAntwortObjekt<IPvModulM> GetPvModul(string p_ModulArtNr);
    IAntwortObjekt<IEnumerable<IZelltypVm>> GetZelltypen();
  }
}
