/*
 * WPF user control that loads its XAML layout and can take the given view model as the data
 * context for its bindings.
 */
using omron.contracts.viewmodels;
using System.Windows;
using System.Windows.Controls;

namespace omron.generator.views
{
    /// <summary>
    /// Interaktionslogik für GeneratorOberflaecheV.xaml
    /// </summary>
    public partial class GeneratorOberflaecheV : UserControl
    {
        public GeneratorOberflaecheV()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the parameterless constructor, so the XAML is loaded before the view model is
        /// assigned.
        /// </summary>
        public GeneratorOberflaecheV(IGeneratorOberflaecheVm p_ViewModel)
            : this()
        {
            DataContext = p_ViewModel;
        }
    }
}
