/*
 * Declares the update and proxy dialogs: showing each one, getting and setting their IProxyM and
 * IUpdateM models, the DatenbankupdateVerfuegbar and ProgrammupdateVerfuegbar notifications, and
 * StartUpdate.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IUpdateService
  {
    void ShowUpdateDialog();
    void ShowProxyDialog();
    IProxyM GetProxyModel();
    void SetProxyModel(IProxyM p_Model);
    IUpdateM GetUpdateModel();
    void SetUpdateModel(IUpdateM p_Model);

    void DatenbankupdateVerfuegbar();
    void ProgrammupdateVerfuegbar();

    void StartUpdate();
  }
}
