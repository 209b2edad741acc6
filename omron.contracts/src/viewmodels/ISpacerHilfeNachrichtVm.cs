/*
 * Help message contract that adds a settable font size and change notification.
 */
namespace omron.contracts.viewmodels
{
    using omron.contracts.data;

    using System.ComponentModel;

    public interface ISpacerHilfeNachrichtVm : IHilfeNachricht, INotifyPropertyChanged
    {

        double FontSize {get; set;}
    }


}
