/*
 * User control pairing its XAML layout with an IErgebnisProjektVm, which the overloaded
 * constructor sets as data context.
 */
namespace omron.ergebnis.views
{
    using System.Windows.Controls;

    using omron.contracts.viewmodels;

    /// <summary>
    /// Interaction logic for ErgebnisProjektV.xaml
    /// </summary>
    public partial class ErgebnisProjektV : UserControl
    {
        #region "Constructor"
        /// <summary>
        /// Only loads the XAML layout and sets no DataContext itself, so a data context must be
        /// supplied from outside or via the other constructor.
        /// </summary>
        public ErgebnisProjektV()
        {
            InitializeComponent();
        }

        public ErgebnisProjektV(IErgebnisProjektVm p_ErgebnisProjektVm)
            : this()
        {
            DataContext = p_ErgebnisProjektVm;
        }
        #endregion
    }
}
