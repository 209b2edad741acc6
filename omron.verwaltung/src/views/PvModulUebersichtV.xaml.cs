/*
 * Code-behind for the PV module overview: the parameterless constructor loads the XAML, and the
 * second chains to it and then uses the given overview view model as DataContext.
 */
using System.Windows.Controls;
using omron.contracts.viewmodels;

namespace omron.verwaltung.views
{
    /// <summary>
    /// "PVModulUebersicht"-View.
    /// </summary>
    public partial class PvModulUebersichtV
    {
        #region Konstruktoren
        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public PvModulUebersichtV()
        {
            // Creates the controls from the XAML; the view-model constructor also runs this first.
            this.InitializeComponent();
        }

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        /// <param name="p_PvModulUebersichtVm">PVModulUebersichtVM-Schnittstelle</param>
        public PvModulUebersichtV(IPvModulUebersichtVm p_PvModulUebersichtVm) : this()
        {
            // Set after the XAML is loaded, so the bindings in the layout read from this view
            // model.
            this.DataContext = p_PvModulUebersichtVm;
        }
        #endregion Konstruktoren

    }
}
