/*
 * Backs the main window: it keeps the title up to date from ProjektnameChangedEvent, and it turns
 * the window's Loaded and Closing events and the help button into calls on the shell service, the
 * Verwaltung service and the help window service. Both of those services are taken from the
 * container only when they are needed.
 */
using System.ComponentModel;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.shell.services;

namespace omron.shell.viewmodels
{
    /// <summary>
    /// ViewModel des Hauptfensters: Titel mit dem Projektnamen, Nachfrage beim Schließen, Laden der
    /// Einstellungen und das Hilfefenster.
    /// </summary>
    public class ShellVm : NotificationObject, IShellVm
    {
        private readonly IUnityContainer m_Container;
        private readonly IShellService m_ShellService;
        /// <summary>
        /// The name starts empty, so the title shows only the product name until a project name
        /// arrives.
        /// </summary>
        private string m_Projektname = string.Empty;

        public ShellVm(IUnityContainer p_Container, IEventAggregator p_EventAggregator, IShellService p_ShellService)
        {
            m_Container = p_Container;
            m_ShellService = p_ShellService;
            ClosingCommand = new DelegateCommand<CancelEventArgs>(OnClosing);
            LoadedCommand = new DelegateCommand(OnLoaded);
            ToggleHilfeFensterCommand = new DelegateCommand(OnToggleHilfeFenster);
            p_EventAggregator.GetEvent<ProjektnameChangedEvent>().Subscribe(OnProjektnameChanged);
        }

        /// <summary>
        /// Produktname, dahinter der Name der Projektdatei, sobald es einen gibt.
        /// </summary>
        public string WindowTitle
        {
            get
            {
                // Example: with product "omron.shell" and project name "Dach", the title is
                // "omron.shell - Dach".
                return string.IsNullOrEmpty(m_Projektname) ? ShellService.Produkt : ShellService.Produkt + " - " + m_Projektname;
            }
        }

        public ICommand ClosingCommand { get; private set; }

        public ICommand LoadedCommand { get; private set; }

        public ICommand ToggleHilfeFensterCommand { get; private set; }

        private void OnProjektnameChanged(string p_Projektname)
        {
            m_Projektname = p_Projektname;
            // WindowTitle is computed, so it has to be raised by hand whenever the name it is
            // built from changes.
            RaisePropertyChanged(() => WindowTitle);
        }

        /// <summary>
        /// Fragt nach dem Speichern des Projekts; bei Abbrechen bleibt das Fenster offen, sonst werden
        /// die Einstellungen gespeichert.
        /// </summary>
        private void OnClosing(CancelEventArgs p_Args)
        {
            // When SpeichernNachfrage returns false, Cancel keeps the window open and the settings
            // are not saved.
            if (!m_Container.Resolve<IVerwaltungsService>().SpeichernNachfrage())
            {
                p_Args.Cancel = true;
                return;
            }
            m_ShellService.SaveKonfiguration();
        }

        private void OnLoaded()
        {
            // Passing true publishes the loaded language, because the views exist now and can
            // react to it.
            m_ShellService.LoadKonfiguration(true);
        }

        private void OnToggleHilfeFenster()
        {
            m_Container.Resolve<IHilfeFensterService>().ToggleVisibility();
        }
    }
}
