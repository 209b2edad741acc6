/*
 * Starts the Auslegung whenever the view is navigated to, and then announces its result.
 * OnNavigatedTo shows a wait cursor and the progress display, publishes navigation and help-text
 * events, and runs StarteAuslegung on a BackgroundWorker. On that worker the Kombination list is
 * stored in the data service and the Ertrag is calculated. When the worker completes,
 * AuslegungAbgeschlossenEvent carries the list to other view models, the progress display is
 * hidden and the cursor is restored. The constructor subscribes to project load, project save and
 * language-change events.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Resources;
using System.Windows.Input;
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.ViewModel;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;
using omron.controls;
using omron.ergebnis.localization;

namespace omron.ergebnis.viewmodels
{
    public class ErgebnisOberflaecheVm : NotificationObject, IErgebnisOberflaecheVm, INavigationAware
    {
        private readonly IUnityContainer m_UnityContainer;
        private readonly IErgebnisOberflaecheService m_DataService;
        private readonly IEventAggregator m_EventAggregator;
        private readonly IAuslegungsService m_AuslegungsService;

        public ErgebnisOberflaecheVm(IUnityContainer p_UnityContainer, IErgebnisOberflaecheService p_DataService,
            IEventAggregator p_EventAggregator, IAuslegungsService p_AuslegungsService)
        {
            m_UnityContainer = p_UnityContainer;
            m_DataService = p_DataService;
            m_EventAggregator = p_EventAggregator;
            m_AuslegungsService = p_AuslegungsService;
            m_DataService.GetModel();

            m_EventAggregator.GetEvent<ProjektGeladenEvent>().Subscribe(ProjektGeladen);
            m_EventAggregator.GetEvent<ProjektSpeichernEvent>().Subscribe(ProjektSpeichern);
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        public bool IsNavigationTarget(NavigationContext p_NavigationContext)
        {
            // Returning true tells Prism to reuse this existing instance for every navigation to
            // the view instead of creating a new one.
            return true;
        }

        public void OnNavigatedFrom(NavigationContext p_NavigationContext)
        {
        }

        public void OnNavigatedTo(NavigationContext p_NavigationContext)
        {
            // The wait cursor and progress display stay active until the RunWorkerCompleted
            // handler resets both, so that handler must run on every path, including a failed
            // Auslegung.
            Mouse.OverrideCursor = Cursors.Wait;
            m_EventAggregator.GetEvent<ToggleProgressVisibilityEvent>().Publish(true);
            m_EventAggregator.GetEvent<NavigatedToErgebnisOverflaecheEvent>().Publish(null);
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Publish(Tuple.Create(Resources.ResourceManager, "Meldung_ErgebnisOberflaeche"));

            BackgroundWorker worker = new BackgroundWorker();
            // DoWork runs on a thread-pool thread. SetVerschaltungsErgebnis must come before
            // CalcErtrag so the yield is calculated from the new Kombination. If StarteAuslegung
            // returns null, Result stays null and no completion event follows.
            worker.DoWork += (p_O, p_E) =>
            {
                Galnelio.Auslegung.Kombination.DataList kombination = m_AuslegungsService.StarteAuslegung();
                if (kombination != null)
                {
                    p_E.Result = kombination;
                    m_DataService.SetVerschaltungsErgebnis(p_E.Result as Galnelio.Auslegung.Kombination.DataList);
                    m_DataService.CalcErtrag();
                }
            };
            worker.RunWorkerCompleted += (p_O, p_E) =>
            {
                // An exception thrown in DoWork ends up in Error, and reading Result then throws.
                // The short-circuit check on Error first avoids that read.
                if (p_E.Error == null && p_E.Result != null)
                {
                    m_EventAggregator.GetEvent<AuslegungAbgeschlossenEvent>().Publish(p_E.Result as Galnelio.Auslegung.Kombination.DataList);
                }
                // RunWorkerCompleted is raised on the thread that started the worker when that
                // thread has a synchronization context, as the UI thread does, so the cursor can
                // be reset here.
                m_EventAggregator.GetEvent<ToggleProgressVisibilityEvent>().Publish(false);
                Mouse.OverrideCursor = null;
            };
            worker.RunWorkerAsync();
        }

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            TranslationManager.Instance.CurrentCulture = p_CultureInfo;
            // The main-menu button registered in the container under the name "ErgebnisButton" has
            // its Text cleared after the culture switch.
            HauptmenueButton hauptmenueButton = m_UnityContainer.Resolve<HauptmenueButton>("ErgebnisButton");
            hauptmenueButton.Text = string.Empty;
        }

        private void ProjektSpeichern(object p_Obj)
        {
        }

        private void ProjektGeladen(IProjekt p_Obj)
        {
        }
    }
}
