/*
 * Drives the inverter page. On each navigation to it, the list is reloaded only if it was never
 * loaded or if the site ID from the management service differs from the one it was loaded for.
 * Project and location events clear that remembered ID to force the next reload. Loading ticks the
 * inverters the project already stores, hooks each row's property changes, wraps the rows in a
 * ListCollectionView and restores the filter kept in the data service. Every change of a row's
 * Checked, and leaving the page, writes the whole checked set back through the data service.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Resources;
using System.Windows.Data;
using Microsoft.Practices.Prism.Commands;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.models;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.wechselrichter.localization;

namespace omron.wechselrichter.viewmodels
{
    /// <summary>
    /// Die Wechselrichterseite: die für das Land des Standorts freigegebenen Wechselrichter, ein Filter
    /// nach Anzahl der MPP-Tracker und die Auswahl, die bei jeder Änderung ins Projekt geht.
    /// </summary>
    public class WechselrichterOberflaecheVm : NotificationObject, IWechselrichterOberflaecheVm, INavigationAware
    {
        private readonly IWechselrichterOberflaecheService m_DataService;
        private readonly IVerwaltungsService m_VerwaltungsService;
        private readonly IEventAggregator m_EventAggregator;
        /// <summary>
        /// Taken once from the data service in the constructor; Land reads and writes it without a
        /// null check.
        /// </summary>
        private readonly IWechselrichterOberflaecheM m_Model;
        private ObservableCollection<IWechselrichterVm> m_Wechselrichter;
        private ICollectionView m_WechselrichterCollection;
        private ObservableCollection<IWechselrichterFilterVm> m_FilterListe;
        /// <summary>
        /// The site the current list belongs to. Null makes the next OnNavigatedTo reload, unless
        /// the site ID it reads is also null.
        /// </summary>
        private String m_StandortId;

        public WechselrichterOberflaecheVm(IWechselrichterOberflaecheService p_DataService, IVerwaltungsService p_VerwaltungsService, IEventAggregator p_EventAggregator)
        {
            m_DataService = p_DataService;
            m_VerwaltungsService = p_VerwaltungsService;
            m_EventAggregator = p_EventAggregator;
            m_Model = m_DataService.GetModel();

            // The string parameter is the resource key of the help text for the focused field.
            GotFocusCommand = new DelegateCommand<string>(GotFocus);
            LostFocusCommand = new DelegateCommand(LostFocus);

            m_EventAggregator.GetEvent<OrtAuswahlChangedEvent>().Subscribe(OrtAuswahlChanged);
            // Opening a project can change the stored selection, so this also invalidates the
            // list.
            m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(ProjektGeladen);
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        #region Ereignisse

        private void OrtAuswahlChanged(string p_OrtId)
        {
            // Die Liste gilt für den Standort, für den sie geladen wurde; beim nächsten Aufruf der
            // Seite wird sie für den neuen Standort geladen.
            m_StandortId = null;
        }

        private void ProjektGeladen(IProjekt p_Projekt)
        {
            m_StandortId = null;
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            RaisePropertyChanged(String.Empty);
        }

        private void GotFocus(string p_Key)
        {
            // The help panel receives both this module's resource manager and the key, so the key
            // is resolved in this module's resources.
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(new Tuple<ResourceManager, string>(Resources.ResourceManager, p_Key));
        }

        private void LostFocus()
        {
            // Falls back to the general help text of the page.
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(new Tuple<ResourceManager, string>(Resources.ResourceManager, "Meldung_WechselrichterOberflaeche"));
        }

        #endregion

        #region Navigation

        public bool IsNavigationTarget(NavigationContext p_NavigationContext)
        {
            // Always true, so Prism reuses this one instance, and with it the loaded list, across
            // navigations.
            return true;
        }

        public void OnNavigatedTo(NavigationContext p_NavigationContext)
        {
            // Published before loading; the LostFocus call then resets the help panel to the page
            // text.
            m_EventAggregator.GetEvent<NavigatedToWechselrichterOberflaecheEvent>().Publish(null);
            LostFocus();

            String l_StandortId = m_VerwaltungsService.LadeStandort();
            // On the first visit the list is null, so it loads. A later visit with the same site
            // ID keeps the list and its ticks, while a different ID, or one cleared by an event,
            // reloads. If both IDs are null, String.Equals returns true, so there is no reload.
            if (m_Wechselrichter == null || !String.Equals(l_StandortId, m_StandortId))
            {
                LadeWechselrichter(l_StandortId);
            }
        }

        public void OnNavigatedFrom(NavigationContext p_NavigationContext)
        {
            // Leaving the page writes the current checked set again, even when nothing changed
            // since the last Checked event.
            SpeichereAuswahl();
        }

        #endregion

        #region Liste

        /// <summary>
        /// Lädt die Wechselrichter des Standorts, hakt die im Projekt gespeicherten an und baut die
        /// Filter nach MPP-Trackern.
        /// </summary>
        private void LadeWechselrichter(String p_StandortId)
        {
            // Stored before the service call, so a failed load still counts as loaded for this
            // site.
            m_StandortId = p_StandortId;
            Land = m_VerwaltungsService.LadeLand();
            var l_Antwort = m_DataService.GetWechselrichter(p_StandortId);
            // A failed answer or null data gives an empty list rather than null, so once loading
            // has run the list is never null.
            m_Wechselrichter = l_Antwort.Erfolgreich && l_Antwort.Daten != null ? l_Antwort.Daten : new ObservableCollection<IWechselrichterVm>();

            // A null stored list means nothing is ticked. Matching is by article number only, so a
            // stored entry counts even if its other data differs.
            List<IWechselrichterM> l_Gespeichert = m_DataService.LadeWechselrichter() ?? new List<IWechselrichterM>();
            foreach (IWechselrichterVm l_Vm in m_Wechselrichter)
            {
                IWechselrichterM l_Model = l_Vm.GetModel();
                // Set on the model, not through the row's Checked setter, so loading raises no
                // selection event on the row and triggers no save.
                l_Model.Checked = l_Gespeichert.Any(p_M => p_M != null && String.Equals(p_M.Artikelnummer, l_Model.Artikelnummer));
                l_Vm.PropertyChanged += WechselrichterPropertyChanged;
            }

            // Each load creates a new view, which is why the filter is applied again below through
            // AktuellerFilter.
            WechselrichterCollection = new ListCollectionView(m_Wechselrichter);
            FilterListe = m_DataService.LadeWechselrichterFilter(p_StandortId);

            IWechselrichterFilterVm l_Filter = m_DataService.GetCurrentWechselrichterFilter();
            // The filter objects are reloaded, so the remembered one is matched by Id. If no entry
            // has that Id, the filter becomes null, which also clears it in the service and shows
            // all inverters. This runs after the new view exists, so the filter applies to it.
            AktuellerFilter = l_Filter == null ? null : FilterListe.FirstOrDefault(p_F => p_F.Id == l_Filter.Id);
            RaisePropertyChanged(String.Empty);
        }

        private void WechselrichterPropertyChanged(object p_Sender, PropertyChangedEventArgs p_E)
        {
            if (p_E.PropertyName == "Checked")
            {
                // Checking or unchecking any single row saves the full checked set, not just the
                // changed row.
                SpeichereAuswahl();
            }
        }

        private void SpeichereAuswahl()
        {
            if (m_Wechselrichter == null) return;
            // Takes the rows from the underlying list, not the view, so checked rows hidden by the
            // current filter are saved as well.
            m_DataService.SpeicherAusgewaehlteWechselrichter(m_Wechselrichter.Where(p_Wr => p_Wr.Checked).ToList());
        }

        #endregion

        #region Eigenschaften

        public string Land
        {
            get { return m_Model.Land; }
            set
            {
                m_Model.Land = value;
                RaisePropertyChanged(() => Land);
            }
        }

        public ICollectionView WechselrichterCollection
        {
            get { return m_WechselrichterCollection; }
            private set
            {
                m_WechselrichterCollection = value;
                RaisePropertyChanged(() => WechselrichterCollection);
            }
        }

        /// <summary>
        /// Ein Filter je vorkommender Anzahl MPP-Tracker.
        /// </summary>
        public ObservableCollection<IWechselrichterFilterVm> FilterListe
        {
            get { return m_FilterListe; }
            private set
            {
                m_FilterListe = value;
                RaisePropertyChanged(() => FilterListe);
            }
        }

        /// <summary>
        /// Der gewählte Filter (null: alle Wechselrichter); wirkt auf die Liste und bleibt im Dienst gemerkt.
        /// </summary>
        public IWechselrichterFilterVm AktuellerFilter
        {
            // The choice lives only in the data service, so it outlasts every reload of the list
            // here.
            get { return m_DataService.GetCurrentWechselrichterFilter(); }
            set
            {
                m_DataService.SetCurrentWechselrichterFilter(value);
                if (WechselrichterCollection != null)
                {
                    // A null filter clears filtering. Before the first load there is no view, so
                    // only the service records the choice.
                    WechselrichterCollection.Filter = value == null ? null : value.Filter;
                }
                RaisePropertyChanged(() => AktuellerFilter);
            }
        }

        public DelegateCommand AlleAnzeigenCommand
        {
            // Builds a new command on every read; running it clears the filter and shows all
            // inverters.
            get { return new DelegateCommand(() => AktuellerFilter = null); }
        }

        public DelegateCommand<string> GotFocusCommand { get; private set; }

        public DelegateCommand LostFocusCommand { get; private set; }

        #endregion
    }
}
