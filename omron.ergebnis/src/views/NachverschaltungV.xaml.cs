/*
 * User control whose XAML layout is loaded first, then bound to the INachverschaltungVm supplied
 * through the overloaded constructor.
 */
namespace omron.ergebnis.views
{
    using System.Windows.Controls;

    using omron.contracts.viewmodels;

    /// <summary>
    /// Interaction logic for NachverschaltungV.xaml
    /// </summary>
    public partial class NachverschaltungV : UserControl
    {
        #region "Constructor"
        public NachverschaltungV()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Delegates to this() for InitializeComponent, so layout creation always precedes
        /// assigning the view model as data context in this constructor.
        /// </summary>
        public NachverschaltungV(INachverschaltungVm p_NachverschaltungVm)
            : this()
        {
            DataContext = p_NachverschaltungVm;
        }
        #endregion
    }
}
