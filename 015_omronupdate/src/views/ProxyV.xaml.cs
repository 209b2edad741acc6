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
      }

      #endregion
   }
}
