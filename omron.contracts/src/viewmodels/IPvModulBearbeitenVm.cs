using System.Windows.Input;

namespace omron.contracts.viewmodels
{
    using System.ComponentModel;
    using Microsoft.Practices.Prism.Regions;

    /// <summary>
    /// Edit form for one solar module; Prism navigation hands the module in and out, so the form
    /// holds no state of its own between visits.
    /// </summary>
    public interface IPvModulBearbeitenVm : INotifyPropertyChanged, INavigationAware
    {
        string ArtNr { get; set; }                      // Bezeichnung fertiges Modul

        string Hersteller { get; set; }                 // Hersteller

        string Name { get; set; }                       // Name eines Modells

        /// <summary>
        /// All numeric fields are strings so the view can bind raw user input; parsing and
        /// validation happen behind this contract, not in the binding.
        /// </summary>
        string MppLeistungW { get; set; }               // Modulleistung im MPP

        string MppSpannungV { get; set; }               // Modulspannung im MPP

        string MppStromA { get; set; }                  // maximaler Modulstrom im MPP

        string Hoehe { get; set; }                      // Hoehe des Moduls in mm

        string Breite { get; set; }                     // Breite des Moduls in mm

        string Tiefe { get; set; }                      // Tiefe des Moduls in mm
               
        string LeerlaufspannungStcV { get; set; }       // Leerlaufspannung im STC

        string KurzschlussstromStcA { get; set; }       // Kurzschlussstrom im STC

        /// <summary>
        /// The coefficient is offered in both mV/K and %/K; the two fields describe the same
        /// quantity in different units.
        /// </summary>
        string TkLeerlaufspannungMvProK { get; set; }   // Leerlaufspannung Temperaturkoeffizient

        string TkLeerlaufspannungProzentProK { get; set; }   // Leerlaufspannung Temperaturkoeffizient

        string TkKurzschlussstromMaProK { get; set; }   // Kurzschlussstrom Temperaturkoeffizient

        string TkKurzschlussstromProzentProK { get; set; }   // Kurzschlussstrom Temperaturkoeffizient

        /// <summary>
        /// The Initial fields hold a second set of STC values beside the ones above, so both sets
        /// have to be kept separately.
        /// </summary>
        string MppSpannungStcInitialV { get; set; }     // Modulspannung im MPP

        string MppStromStcInitialA { get; set; }        // Modulstrom im MPP

        string LeerlaufspannungInititalV { get; set; }   // Leerlaufspannung im STC

        string KurzschlussstromStcInitialA { get; set; }    // Kurzschlussstrom im STC

        string TkLeerlaufspannungInitialMvProK { get; set; }   // Leerlaufspannung Temperaturkoeffizient

        string TkLeerlaufspannungInitialProzentProK { get; set; }   // Leerlaufspannung Temperaturkoeffizient

        string TkKurzschlussstromInitialMaProK { get; set; }   // Kurzschlussstrom Temperaturkoeffizient

        string TkKurzschlussstromInitialProzentProK { get; set; }   // Kurzschlussstrom Temperaturkoeffizient

        string MaxSystemspannungV { get; set; }         // maximale Systemspannung

        /// <summary>
        /// Read-only view over the selectable cell types; the edit form only picks an entry and
        /// never adds to the list.
        /// </summary>
        System.ComponentModel.ICollectionView ZelltypenListe { get; }

        /// <summary>
        /// OK applies the edits; Cancel leaves the form without applying them.
        /// </summary>
        ICommand OkCommand { get; }

        ICommand AbbrechenCommand { get; }
    
    }


}
