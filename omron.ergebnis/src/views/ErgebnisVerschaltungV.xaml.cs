/*
 * User control that loads its XAML layout and takes the IErgebnisVerschaltungVm passed to its
 * constructor as data context.
 */
namespace omron.ergebnis.views
{
    using System.Windows.Controls;

    using omron.contracts.viewmodels;

    /// <summary>
    /// Interaction logic for ErgebnisVerschaltungV.xaml
    /// </summary>
    public partial class ErgebnisVerschaltungV : UserControl
    {
        #region "Constructor"
        public ErgebnisVerschaltungV()
        {
            InitializeComponent();
        }

        public ErgebnisVerschaltungV(IErgebnisVerschaltungVm p_ErgebnisVerschaltungVm)
            : this()
        {
            // Set after InitializeComponent has run through this(), so the loaded controls exist
            // when this view model becomes their binding source.
            DataContext = p_ErgebnisVerschaltungVm;
        }
        #endregion
    }
}
