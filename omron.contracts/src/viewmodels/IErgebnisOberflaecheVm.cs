using System.ComponentModel;

namespace omron.contracts.viewmodels
{
    /// <summary>
    /// View model of the results page.
    /// </summary>
    public interface IErgebnisOberflaecheVm : INotifyPropertyChanged
    {
    }
}
