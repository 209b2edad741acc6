using System.ComponentModel;

namespace omron.contracts.viewmodels
{
    /// <summary>
    /// View model of the PV module manager dialog.
    /// </summary>
    public interface IModulverwaltungVm : INotifyPropertyChanged
    {
    }
}
