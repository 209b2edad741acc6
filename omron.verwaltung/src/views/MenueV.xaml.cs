/*
 * Code-behind for the Menü view: one constructor loads the XAML, and the other reuses it and then
 * binds the given menu view model as DataContext.
 */
using System.Windows.Controls;
using omron.contracts.viewmodels;

namespace omron.verwaltung.views
{
    /// <summary>
    /// "Menü"-View.
    /// </summary>
    public partial class MenueV
    {
        #region Konstruktoren
        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public MenueV()
        {
            // Creates the controls declared in the XAML.
            this.InitializeComponent();
        }

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        /// <param name="p_MenueVm">MenueVM-Schnittstelle</param>
        public MenueV(IMenueVm p_MenueVm) : this()
        {
            // Set only after the XAML is loaded through this(), so bindings pick up this view
            // model.
            this.DataContext = p_MenueVm;
        }

        #endregion Konstruktoren
    }
}
