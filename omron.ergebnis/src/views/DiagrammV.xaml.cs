/*
 * User control whose loaded XAML layout takes an IDiagrammVm, handed to its constructor, as its
 * data context.
 */
namespace omron.ergebnis.views
{
    using System.Windows.Controls;

    using omron.contracts.viewmodels;

    /// <summary>
    /// Interaction logic for DiagrammV.xaml
    /// </summary>
    public partial class DiagrammV : UserControl
    {
        #region "Constructor"
        public DiagrammV()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to this() so the controls are built from XAML before the view model becomes their
        /// data context.
        /// </summary>
        public DiagrammV(IDiagrammVm p_DiagrammVm)
            : this()
        {
            DataContext = p_DiagrammVm;
        }
        #endregion
    }
}
