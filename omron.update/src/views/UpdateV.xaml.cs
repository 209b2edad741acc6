/*
 * Loads the update view's XAML and, when built with an update view model, uses that model as
 * DataContext for bindings.
 */
using System.Windows.Controls;
using omron.contracts.viewmodels;

namespace omron.update.views
{
   public partial class UpdateV : UserControl
   {
      #region Construction

      public UpdateV()
      {
         InitializeComponent();
      }

      public UpdateV(IUpdateVm p_UpdateVm) : this()
      {
         DataContext = p_UpdateVm;
      }

      #endregion
   }
}
