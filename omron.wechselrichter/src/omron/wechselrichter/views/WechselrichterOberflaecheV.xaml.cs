/*
 * WPF user control that takes its view model in the constructor and sets it as DataContext, so the
 * XAML bindings resolve against it.
 */
using System.Windows;
using System.Windows.Controls;
using omron.contracts.viewmodels;
using Galnelio.Common.Message;
using Galnelio.Typ;

namespace omron.wechselrichter.views
{
    public partial class WechselrichterOberflaecheV : UserControl
    {
        public WechselrichterOberflaecheV()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the parameterless constructor, so the XAML is loaded before the view model is
        /// assigned.
        /// </summary>
        public WechselrichterOberflaecheV(IWechselrichterOberflaecheVm p_ViewModel)
            : this()
        {
            DataContext = p_ViewModel;
        }

    }
}
