/*
 * Declares the proxy dialog view model, which can be navigated to through Prism regions. It has a
 * bool UseProxy, host, port, user and password as strings, and OK and Cancel commands.
 */
using System.Windows.Input;
using Microsoft.Practices.Prism.Regions;

namespace omron.contracts.viewmodels
{
  public interface IProxyVm : INavigationAware, IDialogViewModel
  {
    bool UseProxy { get; set; }
    string ProxyHost { get; set; }
    string ProxyPort { get; set; }
    string ProxyUser { get; set; }
    string ProxyPass { get; set; }
    ICommand OkCommand { get; }
    ICommand CancelCommand { get; }
  }
}
