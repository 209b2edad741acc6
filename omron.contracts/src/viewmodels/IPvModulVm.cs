namespace omron.contracts.viewmodels
{
    using System.ComponentModel;
    using omron.contracts.models;

    /// <summary>
    /// Display wrapper around one module model; values are shown as strings.
    /// </summary>
    public interface IPvModulVm : INotifyPropertyChanged
    {
        string ArtNr { get; set; }                      // Bezeichnung fertiges Modul

        string Hersteller { get; set; }                 // Hersteller
           
        string Name { get; set; }                       // Name eines Modells
        
        string MppSpannungStcV { get; set; }            // Modulspannung im MPP

        string MppStromStcA { get; set; }               // Modulstrom im MPP

        string DcNennleistungW { get; set; }            // DC-Nennleistung des Moduls

        /// <summary>
        /// Shown as text, so the view model decides the format and any unit sign.
        /// </summary>
        string Wirkungsgrad { get; set; }               // Wirkungsgrad der Module

        string KurzschlussstromStcA { get; set; }       // Kurzschlussstrom im STC

        string LeerlaufspannungStcV { get; set; }       // Leerlaufspannung im STC
      
        string Zelltyp { get; set; }                    // Zelltyp, Zellmaterial

        string Zellmaterial { get; set; }
            
        string Hoehe { get; set; }                      // Hoehe des Moduls in mm

        string Breite { get; set; }                     // Breite des Moduls in mm

        string Tiefe { get; set; }                      // Tiefe des Moduls in mm
       
        string TkLeerlaufspannungMvProK { get; set; }   // Leerlaufspannung Temperaturkoeffizient
        
        string TkKurzschlussstromMaProK { get; set; }   // Kurzschlussstrom Temperaturkoeffizient

        /// <summary>
        /// Loads the display fields from the given model.
        /// </summary>
        void SetzeModel(IPvModulM p_PvModulM);
         
        /// <summary>
        /// Returns the model behind the displayed fields, so that edits made here can be saved.
        /// </summary>
        IPvModulM GetModel();
  
    }

}
