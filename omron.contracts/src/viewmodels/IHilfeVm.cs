using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface IHilfeVm : INotifyPropertyChanged
  {
    /// <summary>
    /// Exposes one read-only HelpText string.
    /// </summary>
    string HelpText { get; }
  }
}
