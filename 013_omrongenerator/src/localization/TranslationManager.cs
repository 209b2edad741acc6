using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using omron.contracts.localization;

namespace omron.generator.localization
{
    /// <summary>
    /// Übersetzungen des Moduls Generator: eine Instanz mit eigenem Provider; LanguageChanged meldet
    /// den Wechsel der Sprache an die TranslationData-Objekte.
    /// </summary>
    public class TranslationManager : ITranslationManager
    {
        public delegate void LanguageChangedHandler();

        public static event LanguageChangedHandler LanguageChanged;

        private static TranslationManager s_Instance;

        private CultureInfo m_CurrentCulture;

        public static TranslationManager Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new TranslationManager();
                }
                return s_Instance;
            }
        }

        /// <summary>
        /// Die aktuelle Sprache; ohne gesetzte Sprache gilt die UI-Sprache des Threads.
        /// </summary>
        public CultureInfo CurrentCulture
        {
            get { return m_CurrentCulture ?? System.Threading.Thread.CurrentThread.CurrentUICulture; }
            set
            {
                if (Equals(m_CurrentCulture, value))
                {
                    return;
                }
                m_CurrentCulture = value;
                if (value != null)
                {
                    System.Threading.Thread.CurrentThread.CurrentUICulture = value;
                }
                LanguageChangedHandler handler = LanguageChanged;
                if (handler != null)
                {
                    handler();
                }
            }
        }

        public IEnumerable<CultureInfo> SupportedCultures
        {
            get { return TranslationProvider != null ? TranslationProvider.SupportedCultures : Enumerable.Empty<CultureInfo>(); }
        }

        public ITranslationProvider TranslationProvider { get; set; }

        /// <summary>
        /// Übersetzt einen Schlüssel; ein unbekannter Schlüssel kommt als "!Schlüssel!" zurück.
        /// </summary>
        public object Translate(string p_Key)
        {
            if (TranslationProvider != null)
            {
                object translatedValue = TranslationProvider.Translate(p_Key);
                if (translatedValue != null)
                {
                    return translatedValue;
                }
            }
            return string.Format("!{0}!", p_Key);
        }
    }

    /// <summary>
    /// Übersetzungen aus den Ressourcen des Moduls ("omron.generator.localization.Resources").
    /// </summary>
    public class TranslationProvider : ITranslationProvider
    {
        private readonly System.Resources.ResourceManager m_ResourceManager;

        public TranslationProvider(string p_BaseName, System.Reflection.Assembly p_Assembly)
        {
            m_ResourceManager = new System.Resources.ResourceManager(p_BaseName, p_Assembly);
        }

        public object Translate(string p_Key)
        {
            return m_ResourceManager.GetString(p_Key, System.Threading.Thread.CurrentThread.CurrentUICulture);
        }

        /// <summary>
        /// Die Sprachen, für die Ressourcen vorliegen (neutral englisch, dazu deutsch).
        /// </summary>
        public IEnumerable<CultureInfo> SupportedCultures
        {
            get
            {
                return CultureInfo.GetCultures(CultureTypes.AllCultures)
                    .Where(p_Ci => !p_Ci.Equals(CultureInfo.InvariantCulture) && m_ResourceManager.GetResourceSet(p_Ci, true, false) != null)
                    .ToList();
            }
        }
    }
}
