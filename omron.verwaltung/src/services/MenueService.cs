/*
 * Carries out the main menu's actions by resolving views, view models and services from the Unity
 * container and showing them as modal windows, owned by the application's main window when one
 * exists. The module management window is wired to the Prism region manager so its region can be
 * navigated. The About window is remembered while open so CloseAboutDialog can close it from
 * elsewhere. Language choice and the manual both follow the current UI culture.
 */
using System;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Unity;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.verwaltung.views;

namespace omron.verwaltung.services
{
    /// <summary>
    /// Dienst hinter dem Hauptmenü: Modulverwaltung, Internet-Update, Sprachen, Info-Dialog und Handbuch.
    /// </summary>
    public class MenueService : IMenueService
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IEventAggregator m_EventAggregator;
        // object, weil die Dienste auch ohne WPF geladen werden (Tests unter Mono)
        private object m_AboutFenster;

        public MenueService(IUnityContainer p_UnityContainer, IEventAggregator p_EventAggregator)
        {
            m_UnityContainer = p_UnityContainer;
            m_EventAggregator = p_EventAggregator;
        }

        public IMenueM GetModel()
        {
            return m_UnityContainer.Resolve<IMenueM>();
        }

        /// <summary>
        /// Zeigt die Modulverwaltung modal; ihre Region beginnt mit der Übersicht der eigenen Module.
        /// </summary>
        public void ShowModulVerwaltung()
        {
            // The window gets the region manager attached and regions updated before
            // RequestNavigate, so that ModulverwaltungMainRegion inside the view is known to the
            // manager when navigation is requested.
            IRegionManager regionManager = m_UnityContainer.Resolve<IRegionManager>();
            ModulverwaltungV view = m_UnityContainer.Resolve<ModulverwaltungV>();
            Window fenster = new Window
            {
                Content = view,
                DataContext = m_UnityContainer.Resolve<IModulverwaltungVm>(),
                Title = Convert.ToString(localization.TranslationManager.Instance.Translate("Modulverwaltung_Titel")),
                Width = 800,
                Height = 600,
                WindowStartupLocation = WindowStartupLocation.CenterOwner,
                Owner = Application.Current != null ? Application.Current.MainWindow : null
            };
            RegionManager.SetRegionManager(fenster, regionManager);
            RegionManager.UpdateRegions();
            regionManager.RequestNavigate("ModulverwaltungMainRegion", "PvModulUebersichtV");
            // ShowDialog blocks until the window is closed, so the cleanup below runs only
            // afterwards.
            fenster.ShowDialog();
            // Die Region verlässt den RegionManager wieder, damit das nächste Fenster sie neu anlegt
            fenster.Content = null;
            RegionManager.UpdateRegions();
        }

        public void ShowInternetUpdate()
        {
            m_UnityContainer.Resolve<IUpdateService>().ShowUpdateDialog();
        }

        /// <summary>
        /// Die Sprachen der Oberfläche: Deutsch und Englisch.
        /// </summary>
        public ObservableCollection<CultureInfo> GetCultures()
        {
            // A new collection with new CultureInfo objects is built on every call.
            return new ObservableCollection<CultureInfo> { new CultureInfo("de-DE"), new CultureInfo("en-GB") };
        }

        public ICultureInfoVm GetCultureVm(CultureInfo p_Culture)
        {
            ICultureInfoVm vm = m_UnityContainer.Resolve<ICultureInfoVm>();
            vm.IetfLanguageTag = p_Culture.IetfLanguageTag;
            return vm;
        }

        public void ShowAboutDialog()
        {
            AboutV fenster = m_UnityContainer.Resolve<AboutV>();
            // The field holds the window only while it is open modally; CloseAboutDialog does
            // nothing before or after that time.
            m_AboutFenster = fenster;
            fenster.Owner = Application.Current != null ? Application.Current.MainWindow : null;
            fenster.ShowDialog();
            m_AboutFenster = null;
        }

        public void CloseAboutDialog()
        {
            if (m_AboutFenster != null)
            {
                ((Window)m_AboutFenster).Close();
            }
        }

        /// <summary>
        /// Öffnet das Handbuch in der UI-Sprache (neben der Anwendung), deutsch oder sonst englisch.
        /// </summary>
        public void ShowHandbuch()
        {
            // Any UI language other than German selects the English manual; for example, fr-FR
            // gives "en".
            string sprache = Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName == "de" ? "de" : "en";
            // The language code is inserted into the resource's path format, and the path is
            // resolved next to the entry assembly. A missing file is skipped without notice;
            // otherwise the file is handed to the shell to open.
            string pfad = Path.Combine(Path.GetDirectoryName(Assembly.GetEntryAssembly().Location), string.Format(Properties.Resources.HandbuchPfad, sprache));
            if (File.Exists(pfad))
            {
                System.Diagnostics.Process.Start(pfad);
            }
        }
    }
}
