/*
 * Declares a help message built from a header IHilfeNachrichtVm, a content IHilfeNachrichtVm and
 * an Icon string. Because it is itself an IHilfeNachricht, it can go into any help message list.
 */
using System.ComponentModel;
using omron.contracts.data;

namespace omron.contracts.viewmodels
{
  public interface IExtendedHilfeNachrichtVm : INotifyPropertyChanged, IHilfeNachricht
  {
    IHilfeNachrichtVm Header { get; set; }
    IHilfeNachrichtVm Content { get; set; }
    string Icon { get; set; }
  }
}
