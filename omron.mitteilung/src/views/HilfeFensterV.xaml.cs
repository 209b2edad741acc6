/*
 * WPF window that loads its XAML and can take a HilfeFensterVm as the source for its bindings.
 */
using Microsoft.Practices.Unity;
using omron.contracts.viewmodels;
using omron.mitteilung.viewmodels;
using System.Security.Permissions;
using System.Windows;

namespace omron.mitteilung.views
    {
    public partial class HilfeFensterV : Window
        {
        public HilfeFensterV()
            {
            this.InitializeComponent();
            }
        public HilfeFensterV( HilfeFensterVm p_HilfeFensterVm)
            : this()
            {
            // This is set after InitializeComponent runs through this(), so the markup's bindings
            // resolve against the view model.
            this.DataContext = p_HilfeFensterVm;
            }
        }
    }
