using Microsoft.Practices.Prism.Events;
using Microsoft.Practices.Prism.ViewModel;
using omron.contracts.events;
using omron.contracts.services;
using omron.contracts.viewmodels;
using System;
using System.Resources;

namespace omron.mitteilung.viewmodels
{
    /// <summary>
    /// Context help text. It shows the resource key last sent with HelpTextChangedEvent, looked up
    /// in the ResourceManager that came with it.
    /// </summary>
    internal class HilfeVm : NotificationObject, IHilfeVm
    {
        #region Backingfields

        // Service
        private readonly IHilfeService m_DataService = null;
        
        // EventAggregator
        private readonly IEventAggregator m_EventAggregator = null;

        // Ressourcen-Manager
        private ResourceManager m_ResourceManager = null;

        // Key für die Hilfe
        private string m_HelpKey = String.Empty;

        #endregion Backingfields

        #region Properties

        /// <summary>
        /// HelpText
        /// </summary>
        public String HelpText
        {
            get
            {
                // The text is empty until the first HelpTextChangedEvent arrives. After that the
                // key must not be null, because GetString throws on a null key. A key that is not
                // found gives null.
                return m_ResourceManager != null
                    ? m_ResourceManager.GetString(m_HelpKey)
                    : String.Empty;
            }
        }

        #endregion Properties

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the <see cref="HilfeVm"/> class.
        /// </summary>
        /// <param name="p_DataService">Der DataService.</param>
        /// <param name="p_EventAggregator">EventAggregator.</param>
        public HilfeVm(IHilfeService p_DataService, IEventAggregator p_EventAggregator)
        {
            // Backingfields
            m_DataService = p_DataService;
            m_EventAggregator = p_EventAggregator;

            // Service dazu bewegen, das zugehörige Model zu initialisieren.
            m_DataService.GetModel();

            // Eventverdrahtung
            m_EventAggregator.GetEvent<HelpTextChangedEvent>().Subscribe(HelpTextChanged);
            // Both handlers run on the publisher's thread because Prism's default thread option is
            // used.
            m_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);            
        }

        #endregion Constructor

        #region Methoden

        #region EventAggregator

        /// <summary>
        /// HelpText ändern.
        /// </summary>
        /// <param name="p_Parameter">Parameter.
        /// Item1: Ressourcen-Manager.
        /// Item2: Key.
        /// </param>
        private void HelpTextChanged(Tuple<ResourceManager, string> p_Parameter)
        {
            // The manager and the key are always replaced together, so the key is looked up only
            // in the resources it came with.
            m_ResourceManager = p_Parameter.Item1;
            m_HelpKey = p_Parameter.Item2;

            RaisePropertyChanged(() => this.HelpText);
        }

        /// <summary>
        /// Sprache ändern.
        /// </summary>
        /// <param name="p_CultureInfo">CultureInfo.</param>
        private void SpracheChanged(System.Globalization.CultureInfo p_CultureInfo)
        {
            // CultureInfo im TranslationManager setzen
            localization.TranslationManager.Instance.CurrentCulture = p_CultureInfo;
            // This is raised after the culture is handed to the TranslationManager, so bindings
            // re-read the text only once the switch is done.
            RaisePropertyChanged(() => this.HelpText);
        }

        #endregion EventAggregator

        #endregion Methoden
    }
}
