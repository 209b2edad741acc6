using omron.contracts.localization;
using System;
using System.ComponentModel;

namespace omron.ergebnis.localization {
    /// <summary>
    /// Holds translation information
    /// </summary>
    public class TranslationData : INotifyPropertyChanged, ITranslationData {
        #region fields 
        /// <summary>
        /// unique localization key
        /// </summary>
        private string m_Key;

        #endregion

        #region properties

        /// <summary>
        /// Returns the value for the language in the current culture.
        /// </summary>
        public object Value {
            get {
                // Nothing is cached, so each read returns the text for the current language.
                return TranslationManager.Instance.Translate(m_Key);
            }
        }
        /// <summary>
        /// Gets or sets the unique key.
        /// </summary>
        /// <value>
        /// The key.
        /// </value>
        public string Key {
            get { return m_Key; }
            set {
                m_Key = value;
                RaisePropertyChanged(() => Key);
                // Value is looked up from the key, so bindings on Value must refresh whenever the
                // key changes, not only bindings on Key.
                RaisePropertyChanged(() => Value);
            }
        }

        #endregion

        #region ctor
        public TranslationData()
            : this(string.Empty) {
        }



        /// <param name="p_Key">unique localization key</param>
        public TranslationData(string p_Key) {
            m_Key = p_Key;
        }

        void TranslationManager_LanguageChanged() {
            // Only Value depends on the language. Key stays the same.
            RaisePropertyChanged(() => Value);

        }

        #endregion

        #region INotifyPropertyChanged Members

        private PropertyChangedEventHandler m_PropertyChanged;

        /// <summary>
        /// Occurs when a property value changes. The instance listens for language switches only
        /// while this event has subscribers.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged {
            add {
                if (m_PropertyChanged == null && value != null)
                    TranslationManager.LanguageChanged += TranslationManager_LanguageChanged;
                m_PropertyChanged += value;
            }
            remove {
                m_PropertyChanged -= value;
                if (m_PropertyChanged == null)
                    TranslationManager.LanguageChanged -= TranslationManager_LanguageChanged;
            }
        }

        /// <summary>
        /// Notifies clients that a property value has changed.
        /// </summary>
        /// <param name="p_PropertyName">Name of the property.</param>
        protected virtual void RaisePropertyChanged(string p_PropertyName) {
            // The event is null until a handler subscribes.
            if (this.m_PropertyChanged != null)
                this.m_PropertyChanged(this, new PropertyChangedEventArgs(p_PropertyName));
        }

        /// <summary>
        /// Notifies clients that a property value has changed.
        /// </summary>
        /// <param name="p_PropertyExpression">Property expression tree.</param>
        protected virtual void RaisePropertyChanged<T>(System.Linq.Expressions.Expression<Func<T>> p_PropertyExpression) {
            var body = p_PropertyExpression.Body as System.Linq.Expressions.MemberExpression;

            // The expression must be a member access such as () => Key, and the member's name is
            // what gets raised. Any other expression body is not handled here.
            RaisePropertyChanged(body.Member.Name);
        }
        #endregion
    }
}
