/*
 * Contract for one wiring configuration: read-only yield and ratio figures as text, a settable
 * number and expanded state, a replaceable list of Mppt input view models, and SetModel to load.
 */
namespace omron.contracts.viewmodels
{
    using omron.contracts.models;
    using System.Collections.ObjectModel;
    using System.ComponentModel;

    public interface IVerschaltungVm : INotifyPropertyChanged
    {
        string PerformanceRation { get; }

        string Leistungsverhaeltnis { get; }

        string Jahresertrag { get; }

        int VerschaltungsNummer { get; set; }

        bool IsExpanded { get; set; }

        string Anzahl { get; }

        ObservableCollection<IMpptEingabeVm> MpptListe { get; set; }

        void SetModel(IVerschaltungM p_VerschaltungM);
    }
}
