/*
 * Declares what the main menu can ask of its service: its model; showing the ModulVerwaltung,
 * InternetUpdate, about dialog and Handbuch; closing the about dialog; and listing the available
 * cultures with a view model for each CultureInfo.
 */
using System.Collections.ObjectModel;
using System.Globalization;
using omron.contracts.models;
using omron.contracts.viewmodels;

namespace omron.contracts.services
{
  public interface IMenueService
  {
    IMenueM GetModel();
    void ShowModulVerwaltung();
    void ShowInternetUpdate();

    ObservableCollection<CultureInfo> GetCultures();
    ICultureInfoVm GetCultureVm(CultureInfo p_Culture);
    void ShowAboutDialog();
    void CloseAboutDialog();
    void ShowHandbuch();
  }
}
