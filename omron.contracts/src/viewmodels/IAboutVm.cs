/*
 * Declares the about dialog view model: four read-only commands and a read-only Version string,
 * with change notification.
 */
using System.ComponentModel;
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
  public interface IAboutVm : INotifyPropertyChanged
  {
    ICommand NutzungsbedingungenCommand { get; }

    ICommand ContactWebsiteCommand { get; }

    ICommand ContactEmailCommand { get; }

    ICommand CloseCommmand { get; }

    string Version { get; }
  }
}
