/*
 * Inverter screen contract: a settable Land, an inverter collection view, and Prism commands for
 * focus gained, which take a string, and focus lost.
 */
namespace omron.contracts.viewmodels
{
    using System.ComponentModel;
    using Microsoft.Practices.Prism.Commands;

    public interface IWechselrichterOberflaecheVm : INotifyPropertyChanged
    {
        string Land { get; set; }

        ICollectionView WechselrichterCollection { get; }

        DelegateCommand<string> GotFocusCommand { get; }

        DelegateCommand LostFocusCommand { get; }
    }
}
