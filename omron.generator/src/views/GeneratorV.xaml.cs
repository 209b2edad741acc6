/*
 * Tab page that loads its XAML layout and binds to an injected generator view model.
 */
namespace omron.generator.views
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Threading;
    using contracts.viewmodels;

    public partial class GeneratorV : TabItem
    {
        public GeneratorV()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Chaining to this() loads the XAML before the DataContext is assigned.
        /// </summary>
        public GeneratorV(IGeneratorVm p_GeneratorVm) : this()
        {
            this.DataContext = p_GeneratorVm;
        }
    }
}
