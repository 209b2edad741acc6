/*
 * Declares a bindable Hersteller entry with a settable Id and Name.
 */
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface IHerstellerVm : INotifyPropertyChanged
  {
    string Id { get; set; }
    string Name { get; set; }
  }
}
