/*
 * Declares a bindable pair: a settable CosPhiArt value and a read-only display Name.
 */
using System.ComponentModel;
using omron.contracts.enums;

namespace omron.contracts.viewmodels
{
  public interface ICosPhiArtVm : INotifyPropertyChanged
  {
    CosPhiArt Art { get; set; }
    string Name { get; }
  }
}
