/*
 * Code-behind for the HilfeV XAML view: the second constructor loads the markup, then binds it to
 * the given IHilfeVm.
 */
using omron.contracts.viewmodels;

namespace omron.mitteilung.views
    {
    public partial class HilfeV
        {
        public HilfeV()
            {
            this.InitializeComponent();
            }
        public HilfeV( IHilfeVm p_HilfeV ) : this()
            {
            this.DataContext = p_HilfeV;
            }
        }
    }
