/*
 * Contract for one inverter list entry: the datasheet fields as read-only text, plus a DC
 * disconnect flag, an image string and a datasheet command whose link visibility is exposed
 * separately.
 */
namespace omron.contracts.viewmodels
{
    using omron.contracts.models;
    using System.Windows.Input;
    using System.ComponentModel;
    using System.Windows;

    public interface IWechselrichterVm : INotifyPropertyChanged
    {
        ICommand DatenblattCommand { get; }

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

        bool HatDcFreischalter { get; }

        string Bild { get; }

        /// <summary>
        /// FuelleModel loads from an IWechselrichterM and GetModel returns one;
        /// IWechselrichterDatenblattVm declares the same pair of members.
        /// </summary>
        void FuelleModel(IWechselrichterM p_Model);

        IWechselrichterM GetModel();

        System.Windows.Visibility DatenblattLinkVisibility { get; }
        
    }
}
