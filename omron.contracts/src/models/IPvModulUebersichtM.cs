/*
 * Exposes an observable collection of IPvModulM plus property change notification.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace omron.contracts.models
{
    public interface IPvModulUebersichtM : INotifyPropertyChanged
    {
        ObservableCollection<IPvModulM> Module { get; set; }
    }
}
