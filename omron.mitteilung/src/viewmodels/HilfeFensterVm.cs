/*
 * Acts as the view model of the help window. It gathers help messages published through the Prism
 * event aggregator into one observable list and builds a window title from the entry assembly name
 * and a localized text. It subscribes to three events: a language change refreshes the title, an
 * add event appends a message, and a clear event empties the list. The navigation members keep
 * this one instance as the target for every navigation request.
 */
using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.Regions;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.data;
using omron.contracts.events;
using omron.contracts.viewmodels;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Reflection;
using omron.mitteilung.localization;

namespace omron.mitteilung.viewmodels
{
    [SuppressMessage("StyleCop.CSharp.DocumentationRules", "SA1653:DocumentationTextMustNotBeEmpty", Justification = "In the future.")]
    public class HilfeFensterVm : NotificationObject, IHilfeFensterVm
    {
        #region Backingfields

        // EventAggregator
        private readonly IEventAggregator m_EventAggregator = null;

        // Nachrichten
        private ObservableCollection<IHilfeNachricht> m_Nachrichten = null;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// WindowTitle
        /// </summary>
        public String WindowTitle
        {
            get
            {
                // Assemblynamen extrahieren
                Assembly entryAssembly = Assembly.GetEntryAssembly();
                // AssemblyName parses the full display name, so only the simple name is taken and
                // version and culture are dropped.
                AssemblyName assemblyName = new AssemblyName(entryAssembly.FullName);

                // This yields for example "App - <localized title>". The resource is read on every
                // get, which is why a language change only needs to raise a notification.
                return String.Format("{0} - {1}", assemblyName.Name, Resources.HilfeFensterTitel);
            }
        }

        /// <summary>
        /// Nachrichten
        /// </summary>
        public ObservableCollection<IHilfeNachricht> Nachrichten
        {
            get 
            {
                return m_Nachrichten;
            }
            private set
            {
                m_Nachrichten = value;
                RaisePropertyChanged(() => this.Nachrichten);
            }
        }

        #endregion Properties

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="HilfeFensterVm"/> class.
        /// </summary>
        /// <param name="p_EventAggregator">EventAggregator.</param>
        public HilfeFensterVm(IEventAggregator p_EventAggregator)
        {
            // Backingfields
            m_EventAggregator = p_EventAggregator;

            // EventAggregator
            this.m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(OnSpracheChanged);
            // These Prism subscriptions use the default options, so the handlers run on the
            // publisher's thread.
            this.m_EventAggregator.GetEvent<AddHilfeNachrichtEvent>().Subscribe(DoAddNachricht);
            this.m_EventAggregator.GetEvent<ClearHilfeNachrichtenEvent>().Subscribe(ClearHilfeNachrichten);

            // Properties
            this.Nachrichten = new ObservableCollection<IHilfeNachricht>();
        }

        #endregion Constructor

        #region Methoden

        #region Dialog es IDialogViewModel

        /// <summary>
        /// Called when the implementer has been navigated to.
        /// </summary>
        /// <param name="navigationContext"></param>
        public void OnNavigatedTo(NavigationContext navigationContext)
        {
        }

        /// <summary>
        /// Called to determine if this instance can handle the navigation request.
        /// </summary>
        /// <param name="navigationContext"></param>
        /// <returns></returns>
        public bool IsNavigationTarget(NavigationContext navigationContext)
        {
            // Always returning true makes Prism reuse this instance for navigation to this view
            // instead of creating a new one.
            return true;
        }

        /// <summary>
        /// Called when the implementer is being navigated away from. 
        /// </summary>
        /// <param name="navigationContext"></param>
        public void OnNavigatedFrom(NavigationContext navigationContext)
        {
        }

        #endregion Dialog es IDialogViewModel

        #region EventAggregator
        #region Sprache ändern

        /// <summary>
        /// Anzeigesprache ändern.
        /// </summary>
        /// <param name="p_CultureInfo">CultureInfo.</param>
        private void OnSpracheChanged(CultureInfo p_CultureInfo)
        {
            // WindowTitle has no backing field, so this notification makes bindings re-read it and
            // pick up the resource text for the new language.
            RaisePropertyChanged(() => this.WindowTitle);
        }

        #endregion Sprache ändern
        #region Nachrichten verwalten
        
        /// <summary>
        /// Nachricht hinzufügen.
        /// </summary>
        /// <param name="p_HilfeNachricht">HilfeNachricht.</param>
        private void DoAddNachricht(IHilfeNachricht p_HilfeNachricht)
        {
            // Contains compares with Equals, so a message that is already listed is not added a
            // second time. The search is linear over the list.
            if (this.Nachrichten.Contains(p_HilfeNachricht) == false)
            {
                // ObservableCollection raises CollectionChanged itself, so no property
                // notification is needed here.
                this.m_Nachrichten.Add(p_HilfeNachricht);
            }
        }

        /// <summary>
        /// Hilfenachrichten löschen.
        /// </summary>
        /// <param name="p_Parameter">Parameter.</param>
        private void ClearHilfeNachrichten(object p_Parameter)
        {
            m_Nachrichten.Clear();

            // Clear already raises a Reset change, and this extra notification also makes bindings
            // on the property itself re-read the same collection instance.
            this.RaisePropertyChanged(() => this.Nachrichten);
        }

        #endregion Nachrichten verwalten
        #endregion EventAggregator

        #endregion Methoden
    }
}
