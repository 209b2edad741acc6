using System.Windows;
using omron.contracts.viewmodels;

namespace omron.verwaltung.views
{
    /// <summary>
    /// "About" Dialog in eigenem Fenster.
    /// </summary>
    public partial class AboutV 
    {
        #region Konstruktoren

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        public AboutV()
            : base()
        {
            // Loads the controls from the XAML. The view-model constructor chains here first, so
            // the controls exist before binding.
            this.InitializeComponent();
        }

        /// <summary>
        ///   Konstruktor.
        /// </summary>
        /// <param name="p_AboutVm">AboutVM Schnittstelle</param>
        public AboutV(IAboutVm p_AboutVm) : this()
        {
            // XAML bindings resolve against this view model. A null one leaves them without a
            // source.
            this.DataContext = p_AboutVm;
        }
        #endregion Konstruktoren
    }
}
