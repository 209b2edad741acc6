/*
 * Main window contract: a read-only title and commands invoked on load, on closing and to toggle a
 * help window.
 */
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
    using System.ComponentModel;

    //
    // ViewModel für die Anzeige der Anlagenauslegung
    //
    public interface IShellVm : INotifyPropertyChanged
    {
        string WindowTitle { get; }

        ICommand ClosingCommand { get; }

        ICommand LoadedCommand { get; }
        ICommand ToggleHilfeFensterCommand { get; }
    }
   
}
