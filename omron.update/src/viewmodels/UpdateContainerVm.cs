/*
 * Switches the content of the "UpdateMainRegion" region through the Prism region manager: the
 * proxy command navigates it to "ProxyV", and the update command navigates it to "UpdateV". Both
 * commands are built once in the constructor, and their can-execute checks return true, so they
 * stay enabled.
 */
using System.ComponentModel;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Regions;
using omron.contracts.services;
using omron.contracts.viewmodels;

namespace omron.update.viewmodels
{
   public class UpdateContainerVm : IUpdateContainerVm
   {
      #region Private members

      private IRegionManager m_RegionManager;
      private IUpdateService m_UpdateService;

      private readonly ICommand m_ProxyCommand;
      private readonly ICommand m_UpdateCommand;

      #endregion

      #region Public properties

      public ICommand ProxyCommand
      {
         get { return m_ProxyCommand; }
      }

      public ICommand UpdateCommand
      {
         get { return m_UpdateCommand; }
      }

      #endregion

      #region Construction

      public UpdateContainerVm(IRegionManager p_RegionManager, IUpdateService p_UpdateService)
      {
         m_RegionManager = p_RegionManager;
         m_UpdateService = p_UpdateService;

         // Each DelegateCommand calls its execute method when invoked and asks its can-execute
         // method whether the command is enabled.
         m_ProxyCommand = new DelegateCommand(ExecuteProxy, CanExecuteProxy);
         m_UpdateCommand = new DelegateCommand(ExecuteUpdate, CanExecuteUpdate);
      }

      #endregion

      #region Private methods

      private bool CanExecuteUpdate()
      {
         return true;
      }

      private void ExecuteUpdate()
      {
         // Both names must match a region and a view known to the region manager for the
         // navigation to show anything.
         m_RegionManager.RequestNavigate("UpdateMainRegion", "UpdateV");
      }

      private bool CanExecuteProxy()
      {
         return true;
      }

      private void ExecuteProxy()
      {
         m_RegionManager.RequestNavigate("UpdateMainRegion", "ProxyV");
      }

      #endregion

      #region INotifyPropertyChanged impl.

      public event PropertyChangedEventHandler PropertyChanged;

      protected virtual void OnPropertyChanged(string propertyName)
      {
         // Skips raising the event when no handler is subscribed, avoiding a call on a null
         // delegate.
         if (PropertyChanged != null)
         {
            PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
         }
      }

      #endregion
   }
}
