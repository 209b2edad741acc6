/*
 * Declares a read-only view model with a list of IMpptVm entries and the minimum and maximum
 * temperatures as strings.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface IErgebnisVerschaltungVm : INotifyPropertyChanged
  {
    ObservableCollection<IMpptVm> MpptListe { get; }
    string TemperaturMin { get; }
    string TemperaturMax { get; }
  }
}
