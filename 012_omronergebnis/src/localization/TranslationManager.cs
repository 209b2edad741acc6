using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using omron.contracts.localization;

namespace omron.ergebnis.localization {
    /// <summary>
    /// Hält die aktuelle Sprache des Moduls und übersetzt Schlüssel über seinen Provider.
    /// Ein Sprachwechsel setzt die UI-Kultur des Threads und meldet sich über LanguageChanged.
    /// </summary>
    public class TranslationManager : ITranslationManager {
        public delegate void LanguageChangedHandler();

        private static readonly TranslationManager s_Instance = new TranslationManager();

        public static event LanguageChangedHandler LanguageChanged;

        public static TranslationManager Instance {
            get { return s_Instance; }
        }

        private CultureInfo m_CurrentCulture;

        // Die Sprache wird je Modul gehalten: setzt ein anderes Modul die UI-Kultur des Threads zuerst,
        // meldet dieses Modul den Wechsel trotzdem an seine Texte.
        public CultureInfo CurrentCulture {
            get { return m_CurrentCulture ?? Thread.CurrentThread.CurrentUICulture; }
            set {
                if (value == null || value.Equals(m_CurrentCulture)) return;
                m_CurrentCulture = value;
                Thread.CurrentThread.CurrentUICulture = value;
                if (LanguageChanged != null) LanguageChanged();
            }
        }

        public IEnumerable<CultureInfo> SupportedCultures {
            get { return TranslationProvider != null ? TranslationProvider.SupportedCultures : Enumerable.Empty<CultureInfo>(); }
        }

        public ITranslationProvider TranslationProvider { get; set; }

        public object Translate(string p_Key) {
            if (TranslationProvider != null) {
                var translatedValue = TranslationProvider.Translate(p_Key);
                if (translatedValue != null) return translatedValue;
            }
            return string.Format("!{0}!", p_Key);
        }
    }
}
