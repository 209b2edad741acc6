/*
 * Code-behind for the UebersichtV XAML view: the parameterized constructor calls
 * InitializeComponent through this(), then makes the IUebersichtVm its DataContext.
 */
using omron.contracts.viewmodels;

namespace omron.mitteilung.views
    {
    public partial class UebersichtV
        {
        public UebersichtV()
            {
            this.InitializeComponent();
            }
        public UebersichtV( IUebersichtVm p_UebersichtV )
            : this()
            {
            this.DataContext = p_UebersichtV;
            }
        }
    }
