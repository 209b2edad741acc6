using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Resources;
using omron.contracts.localization;

namespace omron.ergebnis.localization {
    /// <summary>
    /// Übersetzt Schlüssel aus den Ressourcen des Moduls in der aktuellen UI-Kultur.
    /// </summary>
    public class TranslationProvider : ITranslationProvider {
        private readonly ResourceManager m_ResourceManager;

        public TranslationProvider(string p_BaseName, Assembly p_Assembly) {
            m_ResourceManager = new ResourceManager(p_BaseName, p_Assembly);
        }

        public object Translate(string p_Key) {
            return m_ResourceManager.GetString(p_Key);
        }

        public IEnumerable<CultureInfo> SupportedCultures {
            get { return new[] { new CultureInfo("de"), new CultureInfo("en") }; }
        }
    }
}
