/*
 * Inverter datasheet contract: a settable Checked flag and read-only text for ratings, voltage and
 * current limits, efficiencies, protection and the Mppt count.
 */
namespace omron.contracts.viewmodels
{
    using omron.contracts.models;
    using System.ComponentModel;

    public interface IWechselrichterDatenblattVm : INotifyPropertyChanged
    {
        bool Checked { get; set; }

        string Name { get; }

        string Nennleistung { get; }

        string Nennspannung { get; }

        string WirkungsgradMax { get; }

        string PvGeneratorLeistungMax { get; }
        
        string MppSpannungMin { get; }
        
        string StartSpannug { get; }
        
        string MppSpannungMax { get; }
        
        string LeerlaufspannungMax { get; }

        string DcStromMax { get; }
        
        string Einspeisephasen { get; }

        string WirkungsgradEurop { get; }
        
        string Schutzart { get; }
        
        string GalvanischeTrennung { get; }
        
        string AnzahlMppt { get; }

        /// <summary>
        /// FuelleModel and GetModel move data between this view model and an IWechselrichterM;
        /// since the strings are read-only here, a view cannot edit them.
        /// </summary>
        void FuelleModel(IWechselrichterM p_Model);

        IWechselrichterM GetModel();
    }
}
