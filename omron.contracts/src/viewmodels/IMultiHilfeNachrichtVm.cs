/*
 * Declares a help message that holds other IHilfeNachricht entries, so messages can nest. Unlike
 * the other help message view models, it does not extend INotifyPropertyChanged.
 */
using System.Collections.ObjectModel;
using omron.contracts.data;

namespace omron.contracts.viewmodels
{
  public interface IMultiHilfeNachrichtVm : IHilfeNachricht
  {
    ObservableCollection<IHilfeNachricht> Nachrichten { get; set; }
  }
}
