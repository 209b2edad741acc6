/*
 * Update dialog contract reached through Prism region navigation. It covers the program and the
 * databases side by side: each has a settable opt-in flag, a read-only Can flag, installed and
 * available versions as text, an observable status log and a progress value, plus shared OK,
 * cancel and proxy commands.
 */
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using Microsoft.Practices.Prism.Regions;

    public interface IUpdateVm : INotifyPropertyChanged, INavigationAware, IDialogViewModel
    {
        bool UpdateProgramm { get; set; }

        bool CanUpdateProgramm { get; }

        string ProgrammVersionLokal { get; }

        string ProgrammVersionOnline { get; }

        ObservableCollection<string> ProgrammStatus {get;}

        double ProgrammProgress { get; }

        bool UpdateDatenbank { get; set; }

        bool CanUpdateDatenbank { get; }

        string DatenbankenInstalliert { get; }

        string DatenbankenVerfuegbar { get; }

        ObservableCollection<string> DatenbankStatus { get; }

        double DatenbankProgress { get; }

        ICommand OkCommand { get; }

        ICommand CancelCommand { get; }

        ICommand ProxyCommand { get; }


    }
}
