/*
 * Hosts the main window and hands its Loaded and Closing events to the view model as commands.
 * CloseMainWindowEvent closes the window through the normal Close, so a close from the menu passes
 * the same save prompt as a click on the window's close button.
 */
using System.ComponentModel;
using System.Windows;
using Microsoft.Practices.Prism.Events;
using omron.contracts.events;
using omron.contracts.splash;
using omron.contracts.viewmodels;

namespace omron.shell.views
{
    /// <summary>
    /// Das Hauptfenster mit den Regionen; Laden und Schließen gehen an das ViewModel, das
    /// CloseMainWindowEvent (Menü "Beenden") schließt das Fenster.
    /// </summary>
    public partial class Shell : Window, IShell
    {
        private readonly IShellVm m_ViewModel;

        public Shell(IShellVm p_ViewModel, IEventAggregator p_EventAggregator)
        {
            InitializeComponent();
            m_ViewModel = p_ViewModel;
            DataContext = p_ViewModel;
            Loaded += OnLoaded;
            Closing += OnClosing;
            p_EventAggregator.GetEvent<CloseMainWindowEvent>().Subscribe(OnCloseMainWindow);
        }

        private void OnLoaded(object p_Sender, RoutedEventArgs p_E)
        {
            m_ViewModel.LoadedCommand.Execute(null);
        }

        private void OnClosing(object p_Sender, CancelEventArgs p_E)
        {
            // The same CancelEventArgs goes to the command, so a Cancel set by the view model
            // stops the close.
            m_ViewModel.ClosingCommand.Execute(p_E);
        }

        private void OnCloseMainWindow(object p_Payload)
        {
            Close();
        }
    }
}
