/*
 * Turns a resource key into a bindable item whose Name is the localized text for that key.
 */
namespace omron.generator.viewmodels
{
    #region

    using System;
    using System.Globalization;
    using System.Linq.Expressions;
    using localization;
    using Microsoft.Practices.Prism.Events;
    using Microsoft.Practices.Prism.ViewModel;
    using contracts.events;
    using contracts.viewmodels;

    #endregion

    public class ZelltypVm : NotificationObject,IZelltypVm
    {
        #region Privates Feld

        private string m_TextKey;

        #endregion

        #region Public Properties

        /// <summary>
        /// für die Zuordnung ob eine Zelle eine Einfachzelle oder eien Tandemzelle ist.
        /// </summary>
        public string TextKey
        {
            get { return m_TextKey; }
            // Setting the key notifies only for TextKey, so a bound Name refreshes only through
            // the language-change notification below.
            set
            {
                m_TextKey = value;
                RaisePropertyChanged(() => TextKey);
            }
        }

        public string Name
        {
            // Looked up on each read with the thread's current UI culture. ResourceManager returns
            // null for an unmatched key and throws when the key is null.
            get { return Resources.ResourceManager.GetString(TextKey); }
        }

        #endregion

        #region Constructor

        public ZelltypVm(IEventAggregator p_EventAggregator)
        {
            p_EventAggregator.GetEvent<SpracheChangedEvent>().Subscribe(SpracheChanged);
        }

        #endregion

        private void SpracheChanged(CultureInfo p_CultureInfo)
        {
            // An empty name marks all properties changed, which re-reads Name in the new culture.
            RaisePropertyChanged(string.Empty);
        }
    }
}
