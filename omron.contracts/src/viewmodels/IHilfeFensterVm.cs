/*
 * Declares the help window view model: a dialog view model that also takes part in Prism region
 * navigation, with a read-only title and an ObservableCollection of IHilfeNachricht entries.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using Microsoft.Practices.Prism.Regions;
using omron.contracts.data;

namespace omron.contracts.viewmodels
{
  public interface IHilfeFensterVm : IDialogViewModel, INavigationAware, INotifyPropertyChanged
  {
    string WindowTitle { get; }
    ObservableCollection<IHilfeNachricht> Nachrichten { get; }
  }
}
