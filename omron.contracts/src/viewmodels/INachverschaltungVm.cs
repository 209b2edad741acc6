/*
 * Declares a view model with a settable ObservableCollection of IVerschaltungVm entries and a
 * settable WPF Visibility called AuslegungVisibility.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;

namespace omron.contracts.viewmodels
{
  public interface INachverschaltungVm : INotifyPropertyChanged
  {
    ObservableCollection<IVerschaltungVm> VerschaltungListe { get; set; }
    Visibility AuslegungVisibility { get; set; }
  }
}
