/*
 * Declares a bindable culture entry with a settable Checked state and IetfLanguageTag, and a
 * read-only NativeName and Flag.
 */
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface ICultureInfoVm : INotifyPropertyChanged
  {
    bool Checked { get; set; }
    string NativeName { get; }
    string IetfLanguageTag { get; set; }
    string Flag { get; }
  }
}
