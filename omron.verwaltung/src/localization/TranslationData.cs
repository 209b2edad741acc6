/*
 * Exposes a translated text for a key in a form that bindings can watch through
 * INotifyPropertyChanged. Value is looked up through TranslationManager.Instance on every read,
 * and setting Key raises change notices for both Key and Value. The event accessors keep the
 * handler list lock-free and tie the static TranslationManager.LanguageChanged subscription to
 * whether any handler is present.
 */
namespace omron.verwaltung.localization
{
    using System.ComponentModel;
    using omron.contracts.localization;


    public class TranslationData : INotifyPropertyChanged, ITranslationData
    {
        #region Fields
        private string m_Key;
        /// <summary>
        /// Backing delegate for PropertyChanged, written only by the compare-exchange loops in the
        /// event accessors.
        /// </summary>
        private PropertyChangedEventHandler propertyChangedEvent;
        #endregion Fields


        #region Properties
        public object Value
        {
            get
            {
                // Nothing is cached, so the first read after a language switch already returns
                // text in the new language.
                return TranslationManager.Instance.Translate(this.m_Key);
            }
        }


        public string Key
        {
            get
            {
                return this.m_Key;
            }
            set
            {
                this.m_Key = value;
                this.OnPropertyChanged("Key");
                // Value is derived from the key, so listeners must re-read it as well.
                this.OnPropertyChanged("Value");
            }
        }
        #endregion Properties


        #region Constructors
        public TranslationData()
            : this(string.Empty)
        {
        }


        public TranslationData(string p_Key)
        {
            this.m_Key = p_Key;
        }


        #endregion Constructors


        #region Methods

        /// <summary>
        /// Raised through the static LanguageChanged event; a "Value" notice is enough because the
        /// key itself stays the same.
        /// </summary>
        private void TranslationManager_LanguageChanged()
        {
            this.OnPropertyChanged("Value");
        }
        #endregion Methods


        #region IPropertyChanged Members
        public event PropertyChangedEventHandler PropertyChanged
        {
            add
            {
                PropertyChangedEventHandler current, expected, combined;
                current = this.propertyChangedEvent;
                do
                {
                    expected = current;
                    combined = expected + value;
                    // If another thread replaced the delegate after it was read, CompareExchange
                    // returns that newer delegate, which differs from expected, so the combine is
                    // redone on it.
                    current = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref this.propertyChangedEvent, combined, expected);
                } while (current != expected);
                // The instance listens for language switches only while PropertyChanged has subscribers.
                if (expected == null && combined != null)
                {
                    TranslationManager.LanguageChanged += this.TranslationManager_LanguageChanged;
                }
            }
            remove
            {
                PropertyChangedEventHandler current, expected, reduced;
                current = this.propertyChangedEvent;
                do
                {
                    expected = current;
                    reduced = expected - value;
                    current = System.Threading.Interlocked.CompareExchange<PropertyChangedEventHandler>(ref this.propertyChangedEvent, reduced, expected);
                } while (current != expected);
                // Removing a handler that was never added leaves reduced equal to expected, so the
                // subscription stays.
                if (expected != null && reduced == null)
                {
                    TranslationManager.LanguageChanged -= this.TranslationManager_LanguageChanged;
                }
            }
        }


        protected virtual void OnPropertyChanged(string propertyName)
        {
            if (this.propertyChangedEvent != null)
            {
                this.propertyChangedEvent(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        #endregion IPropertyChanged Members
    }
}
