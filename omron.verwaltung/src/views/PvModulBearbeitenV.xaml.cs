/*
 * Code-behind for the view that edits a PV module: the parameterless constructor loads the XAML,
 * and the second chains to it before binding the given edit view model.
 */
using System.Windows.Controls;
using omron.contracts.viewmodels;

namespace omron.verwaltung.views
{
    /// <summary>
    /// "PVModulBearbeiten"-View.
    /// </summary>
    public partial class PvModulBearbeitenV
    {
        #region Konstruktoren
        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public PvModulBearbeitenV()
        {
            // Creates the controls from the XAML; the view-model constructor also runs this first.
            this.InitializeComponent();
        }

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        /// <param name="p_PvModulBearbeitenVm">PVModulBearbeitenVM-Schnittstelle</param>
        public PvModulBearbeitenV(IPvModulBearbeitenVm p_PvModulBearbeitenVm) : this()
        {
            // Because this() has already built the controls, their bindings resolve against this
            // edit view model.
            this.DataContext = p_PvModulBearbeitenVm;
        }
        #endregion Konstruktoren
    }
}
