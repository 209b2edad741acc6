/*
 * Loads the container user control's XAML markup and adds no logic beyond InitializeComponent.
 */
using System.Windows.Controls;

namespace omron.update.views
{
   public partial class UpdateContainerV : UserControl
   {
      #region Construction

      public UpdateContainerV()
      {
         InitializeComponent();
      }

      #endregion
   }
}
