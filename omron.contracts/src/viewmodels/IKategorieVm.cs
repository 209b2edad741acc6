using System.Collections.Generic;
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  /// <summary>
  /// Category that carries its name in several languages in Names.
  /// </summary>
  public interface IKategorieVm : INotifyPropertyChanged
  {
    string Id { get; set; }
    IDictionary<string, string> Names { get; set; }
    string Name { get; } //funktioniert im Wizard nur als ReadOnly!
  }
}
