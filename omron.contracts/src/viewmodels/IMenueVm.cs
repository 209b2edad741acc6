/*
 * Declares the main menu view model: one read-only ICommand per menu entry, ten in all, plus an
 * ICollectionView of cultures. Despite the Click suffix, each entry is a command, not an event
 * handler.
 */
using System.ComponentModel;
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
  public interface IMenueVm : INotifyPropertyChanged
  {
    ICommand ProjektNeuClick { get; }
    ICommand ProjektOeffnenClick { get; }
    ICommand ProjektSpeichernClick { get; }
    ICommand ProjektSpeichernUnterClick { get; }
    ICommand BeendenClick { get; }
    ICommand PvModulVerwaltungClick { get; }
    ICommand InternetUpdateClick { get; }
    ICommand DruckenClick { get; }
    ICommand DruckVorschauClick { get; }
    ICommand HandbuchClick { get; }

    ICollectionView CulturesView { get; }
  }
}
