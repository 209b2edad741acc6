using System.Windows.Controls;
using omron.contracts.viewmodels;

namespace omron.update.views
{
   public partial class ProxyV : UserControl
   {
      #region Construction

      public ProxyV()
      {
         InitializeComponent();
      }

      /// <summary>
      /// Chaining to this() runs InitializeComponent before DataContext is assigned.
      /// </summary>
      public ProxyV(IProxyVm p_ProxyVm) : this()
      {
         DataContext = p_ProxyVm;
         txtPassword.Password = p_ProxyVm.ProxyPass ?? string.Empty;
      }

      /// <summary>
      /// Die PasswordBox bietet keine Bindung an; das Passwort geht hier an das ViewModel.
      /// </summary>
      private void TxtPasswordPasswordChanged(object sender, System.Windows.RoutedEventArgs e)
      {
         var proxyVm = DataContext as IProxyVm;
         if (proxyVm != null) proxyVm.ProxyPass = txtPassword.Password;
      }

      #endregion
   }
}
