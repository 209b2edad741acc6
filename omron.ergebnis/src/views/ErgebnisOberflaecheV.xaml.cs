/*
 * User control that builds its layout from XAML and binds it to the IErgebnisOberflaecheVm given
 * at construction.
 */
namespace omron.ergebnis.views
{
    using System.Windows.Controls;

    using omron.contracts.viewmodels;

    /// <summary>
    /// Interaction logic for ErgebnisOberflaecheV.xaml
    /// </summary>
    public partial class ErgebnisOberflaecheV : UserControl
    {
        #region "Constructor"
        public ErgebnisOberflaecheV()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Running the parameterless constructor first creates the control tree, so assigning
        /// DataContext afterwards gives the existing controls their binding source.
        /// </summary>
        public ErgebnisOberflaecheV(IErgebnisOberflaecheVm p_ViewModel)
            : this()
        {
            DataContext = p_ViewModel;
        }
        #endregion
    }
}
