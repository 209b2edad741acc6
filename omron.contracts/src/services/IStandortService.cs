/*
 * Declares access to site data. It lists Laender as IKategorieM entries and lists IStandortM
 * entries through an IStandortFilter. It finds sites, categories, Rohdaten and the Land of a
 * category by id. It also builds view models, where a Standort view model needs both the
 * IStandortM and an IRohdatenM. Every member except StandorteNeuladen returns an IAntwortObjekt.
 */
using System.Collections.ObjectModel;
using omron.contracts.antwort;
using omron.contracts.data;
using omron.contracts.models;
using omron.contracts.viewmodels;

namespace omron.contracts.services
{
  public interface IStandortService
  {
    IAntwortObjekt<ObservableCollection<IKategorieM>> GetLaender();
    IAntwortObjekt<ObservableCollection<IStandortM>> GetStandorte(IStandortFilter p_Filter);
    IAntwortObjekt<IKategorieVm> GetKategorieVm(IKategorieM p_KategorieM);
    IAntwortObjekt<IStandortVm> GetStandortVm(IStandortM p_StandortM, IRohdatenM p_RohdatenM);
    IAntwortObjekt<IRohdatenM> GetRohdaten(string p_RohdatenId);
    IAntwortObjekt<IStandortM> GetStandortById(string p_Id);
    IAntwortObjekt<IKategorieM> GetKategorieById(string p_KategorieId);
    IAntwortObjekt<IKategorieM> GetLandByKategorieId(string p_KategorieId);
    void StandorteNeuladen();
  }
}
