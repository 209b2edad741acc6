/*
 * Backs the application menu by exposing Prism DelegateCommands and a collection view of
 * selectable cultures. Clicks are forwarded to the menu, administration or print services, and
 * closing the main window is published as an event. The constructor fetches the model, creates the
 * commands and loads the cultures before it subscribes to language changes, because SpracheChanged
 * walks CulturesView. On each SpracheChangedEvent, entries are checked or unchecked by matching
 * IETF tag, and the translation manager's culture is switched.
 */
#region

using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows.Data;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts;
using omron.contracts.druck;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.verwaltung.localization;

#endregion

namespace omron.verwaltung.viewmodels
{
    internal class MenueVm : NotificationObject, IMenueVm
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IMenueService m_DataService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IMenueM m_Model;
        private readonly IDruckService m_DruckService;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private ICollectionView m_CulturesView;
        private ICommand m_PvModulVerwaltungClick;
        private ICommand m_InternetUpdateClick;
        private ICommand m_DruckenClick;
        private ICommand m_DruckVorschauClick;
        private ICommand m_ProjektNeuClick;
        private ICommand m_ProjektOeffnenClick;
        private ICommand m_ProjektSpeichernClick;
        private ICommand m_ProjektSpeichernUnterClick;
        private ICommand m_BeendenClick;
        private ICommand m_InfoClick;
        private ICommand m_HandbuchClick;

        /// <summary>
        /// The setter raises PropertyChanged so that bindings follow when LadeKulturen assigns a
        /// new view.
        /// </summary>
        public ICollectionView CulturesView {
            get { return m_CulturesView; }
            private set {
                m_CulturesView = value;
                RaisePropertyChanged(() => CulturesView);
            }
        }

        public ICommand ProjektNeuClick {
            get { return m_ProjektNeuClick; }
        }

        public ICommand ProjektOeffnenClick {
            get { return m_ProjektOeffnenClick; }
        }

        public ICommand ProjektSpeichernClick {
            get { return m_ProjektSpeichernClick; }
        }

        public ICommand ProjektSpeichernUnterClick {
            get { return m_ProjektSpeichernUnterClick; }
        }

        public ICommand BeendenClick {
            get { return m_BeendenClick; }
        }

        public ICommand PvModulVerwaltungClick {
            get { return m_PvModulVerwaltungClick; }
        }

        public ICommand InternetUpdateClick {
            get { return m_InternetUpdateClick; }
        }

        public ICommand DruckenClick {
            get { return m_DruckenClick; }
        }

        public ICommand DruckVorschauClick {
            get { return m_DruckVorschauClick; }
        }

        public ICommand InfoClick {
            get { return m_InfoClick; }
        }

        /// <summary>
        /// Unlike the other commands, this one has a notifying private setter, and InitCommands
        /// assigns it through the property rather than the field.
        /// </summary>
        public ICommand HandbuchClick {
            get { return m_HandbuchClick; }
            private set {
                m_HandbuchClick = value;
                RaisePropertyChanged(() => HandbuchClick);
            }
        }

        /// <summary>
        /// All dependencies are injected, and the menu model is taken from the menu service once
        /// here.
        /// </summary>
        public MenueVm(IUnityContainer p_UnityContainer, IMenueService p_DataService,
            IEventAggregator p_EventAggregator, IDruckService p_DruckService, IVerwaltungsService p_VerwaltungsService)
        {
            m_UnityContainer = p_UnityContainer;
            m_DataService = p_DataService;
            m_EventAggregator = p_EventAggregator;
            m_DruckService = p_DruckService;
            m_VerwaltungsService = p_VerwaltungsService;
            m_Model = m_DataService.GetModel();
            // Commands are created first so the bound properties are non-null before any view
            // reads them.
            InitCommands();
            // Cultures must be loaded before the subscription below, since SpracheChanged
            // enumerates CulturesView.
            LadeKulturen();
            // für Sprachänderungen registrieren
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        private void InitCommands()
        {
            // Commands built with a CanExecute delegate can be re-queried. InternetUpdateClick and
            // InfoClick have none, so they are always executable.
            m_PvModulVerwaltungClick = new DelegateCommand(ExecutePvModulVerwaltungClick, CanExecutePvModulVerwaltungClick);
            m_InternetUpdateClick = new DelegateCommand(ExecuteInternetUpdateClick);
            m_DruckenClick = new DelegateCommand(ExecuteDruckenClick, CanExecuteDruckenClick);
            m_DruckVorschauClick = new DelegateCommand(ExecuteDruckVorschauClick, CanExecuteDruckVorschauClick);
            m_ProjektNeuClick = new DelegateCommand(ExecuteProjektNeuClick, CanExecuteProjektNeuClick);
            m_ProjektOeffnenClick = new DelegateCommand(ExecuteProjektOeffnenClick, CanExecuteProjektOeffnenClick);
            m_ProjektSpeichernClick = new DelegateCommand(ExecuteProjektSpeichernClick, CanExecuteProjektSpeichernClick);
            m_ProjektSpeichernUnterClick = new DelegateCommand(ExecuteProjektSpeichernUnterClick, CanExecuteProjektSpeichernUnterClick);
            m_BeendenClick = new DelegateCommand(ExecuteBeendenClick, CanExecuteBeendenClick);
            m_InfoClick = new DelegateCommand(ExecuteInfoClick);
            HandbuchClick = new DelegateCommand(ExecuteHandbuch, CanExecuteHandbuch);
        }

        /// <summary>
        /// Every CanExecute method here returns a constant true, so the bound menu entries stay
        /// enabled.
        /// </summary>
        private bool CanExecuteBeendenClick()
        {
            return true;
        }

        private void ExecuteBeendenClick()
        {
            // The payload is null; closing is left to whatever subscribes to CloseMainWindowEvent.
            m_EventAggregator.GetEvent<CloseMainWindowEvent>().Publish(null);
        }

        private bool CanExecuteProjektSpeichernUnterClick()
        {
            return true;
        }

        private void ExecuteProjektSpeichernUnterClick()
        {
            // Saving, opening and creating projects are delegated to the administration service,
            // which handles any dialogs.
            m_VerwaltungsService.SpeichereProjektUnter();
        }

        private bool CanExecuteProjektSpeichernClick()
        {
            return true;
        }

        private void ExecuteProjektSpeichernClick()
        {
            m_VerwaltungsService.SpeichereProjekt();
        }

        private bool CanExecuteProjektOeffnenClick()
        {
            return true;
        }

        private void ExecuteProjektOeffnenClick()
        {
            m_VerwaltungsService.OeffneProjekt();
        }

        private bool CanExecuteProjektNeuClick()
        {
            return true;
        }

        private void ExecuteProjektNeuClick()
        {
            m_VerwaltungsService.NeuesProjekt();
        }

        private void ExecutePvModulVerwaltungClick()
        {
            m_DataService.ShowModulVerwaltung();
        }

        private bool CanExecutePvModulVerwaltungClick()
        {
            return true;
        }

        private void ExecuteInternetUpdateClick()
        {
            m_DataService.ShowInternetUpdate();
        }

        private void ExecuteDruckenClick()
        {
            // The configuration is resolved from the container on each click. The Preview flag is
            // the only difference between printing and print preview; here false sends the job
            // straight to printing.
            var konfig = m_UnityContainer.Resolve<IDruckKonfiguration>();
            konfig.Preview = false;
            m_DruckService.Drucken(konfig);
        }

        private bool CanExecuteDruckenClick()
        {
            return true;
        }

        private void ExecuteDruckVorschauClick()
        {
            var konfig = m_UnityContainer.Resolve<IDruckKonfiguration>();
            // Preview true routes the same Drucken call to a preview instead of the printer.
            konfig.Preview = true;
            m_DruckService.Drucken(konfig);
        }

        private bool CanExecuteDruckVorschauClick()
        {
            return true;
        }

        private void ExecuteInfoClick()
        {
            m_DataService.ShowAboutDialog();
        }

        private bool CanExecuteHandbuch()
        {
            return true;
        }

        private void ExecuteHandbuch()
        {
            m_DataService.ShowHandbuch();
        }

        private void LadeKulturen()
        {
            // Each culture from the menu service is wrapped in its own view model by the same
            // service.
            var cis = m_DataService.GetCultures();
            var vms = new ObservableCollection<ICultureInfoVm>();
            cis.ToList().ForEach(p_Ci => { vms.Add(m_DataService.GetCultureVm(p_Ci)); });

            // Wrapping the collection in a ListCollectionView gives bindings a current item.
            CulturesView = new ListCollectionView(vms);
            // This selects the first culture; if the list is empty, there is no current item.
            CulturesView.MoveCurrentToFirst();
        }

        private bool canPrint()
        {
            // Returns true only when the administration service yields a non-empty location
            // string.
            return !String.IsNullOrEmpty(m_VerwaltungsService.LadeStandort());
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            // CulturesView is untyped, so each item is cast to ICultureInfoVm. Checked is written
            // only when it actually differs. For example, with de-DE checked and an event for
            // en-US, en-US becomes checked and de-DE unchecked.
            foreach (ICultureInfoVm civm in CulturesView) {
                if (civm.IetfLanguageTag.Equals(p_CultureInfo.IetfLanguageTag) && civm.Checked == false) {
                    civm.Checked = true;
                }

                if (!civm.IetfLanguageTag.Equals(p_CultureInfo.IetfLanguageTag) && civm.Checked) {
                    civm.Checked = false;
                }
            }
            // The translation manager is switched after the check marks, so the menu state already
            // matches the new culture.
            TranslationManager.Instance.CurrentCulture = p_CultureInfo;
        }
    }
}
