/*
 * Contract for a view model that lists PV modules through a bindable collection view, with
 * commands for new, edit, delete, close and selection changes.
 */
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
    using System.ComponentModel;

    public interface IPvModulUebersichtVm : INotifyPropertyChanged
    {
        System.ComponentModel.ICollectionView ModuleView { get; set; }

        ICommand NeuCommand { get; }

        ICommand BearbeitenCommand { get; }

        ICommand LoeschenCommand { get; }

        ICommand SchliessenCommand { get; }

        ICommand SelectionChangedCommand { get; }

    }


}
