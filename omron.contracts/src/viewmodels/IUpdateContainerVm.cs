/*
 * Dialog view model contract with change notification and two commands, ProxyCommand and
 * UpdateCommand.
 */
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
    using System.ComponentModel;

    public interface IUpdateContainerVm : INotifyPropertyChanged, IDialogViewModel
    {
        ICommand ProxyCommand { get; } 
        ICommand UpdateCommand { get; }
    
    }


}
