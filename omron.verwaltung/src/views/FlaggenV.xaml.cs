/*
 * Code-behind for the Flaggen view: the parameterless constructor loads the XAML, and the other
 * chains to it and then makes the given view model the DataContext.
 */
using System.Windows.Controls;
using omron.contracts.viewmodels;

namespace omron.verwaltung.views
{
    /// <summary>
    /// "Flaggen"-View.
    /// </summary>
    public partial class FlaggenV
    {
        #region Konstruktoren
        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public FlaggenV()
        {
            // Builds the elements declared in this class's XAML.
            this.InitializeComponent();
        }

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        /// <param name="p_FlaggenVm">FlaggenVM-Schnittstelle</param>
        public FlaggenV(IFlaggenVm p_FlaggenVm) : this()
        {
            // Runs after this() has loaded the XAML, so its bindings resolve against this view
            // model.
            this.DataContext = p_FlaggenVm;
        }
        #endregion Konstruktoren

    }
}
