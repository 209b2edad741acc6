using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace omron.contracts.localization
{
    /// <summary>
    /// Gemeinsamer Teil der TranslationManager der Module: jedes Modul leitet seinen eigenen
    /// TranslationManager davon ab (class TranslationManager : TranslationManagerBase&lt;TranslationManager&gt;),
    /// so hat jedes Modul eine eigene Instanz mit eigenem Provider und ein eigenes LanguageChanged.
    /// </summary>
    /// <typeparam name="T">Der abgeleitete TranslationManager.</typeparam>
    public abstract class TranslationManagerBase<T> : ITranslationManager where T : TranslationManagerBase<T>, new()
    {
        /// <summary>
        /// Signatur des Ereignisses LanguageChanged.
        /// </summary>
        public delegate void LanguageChangedHandler();

        /// <summary>
        /// Wird ausgelöst, wenn CurrentCulture wechselt; die TranslationData-Objekte lesen dann ihren Wert neu.
        /// </summary>
        public static event LanguageChangedHandler LanguageChanged;

        private static T s_Instance;

        private CultureInfo m_CurrentCulture;

        /// <summary>
        /// Die eine Instanz dieses TranslationManagers.
        /// </summary>
        public static T Instance
        {
            get
            {
                if (s_Instance == null)
                {
                    s_Instance = new T();
                }
                return s_Instance;
            }
        }

        /// <summary>
        /// Ruft die aktuelle Sprache ab bzw. setzt sie; ohne gesetzte Sprache gilt die UI-Sprache des Threads.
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

        /// <summary>
        /// Die Sprachen, die der Provider kennt.
        /// </summary>
        public IEnumerable<CultureInfo> SupportedCultures
        {
            get { return TranslationProvider != null ? TranslationProvider.SupportedCultures : Enumerable.Empty<CultureInfo>(); }
        }

        /// <summary>
        /// Die Quelle der Übersetzungen.
        /// </summary>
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
    /// Übersetzungen aus den Ressourcen eines Moduls (z. B. "omron.verwaltung.localization.Resources").
    /// </summary>
    public class ResxTranslationProvider : ITranslationProvider
    {
        private readonly System.Resources.ResourceManager m_ResourceManager;

        /// <summary>
        /// Konstruktor.
        /// </summary>
        /// <param name="p_BaseName">Basisname der Ressourcen.</param>
        /// <param name="p_Assembly">Assembly, die die Ressourcen enthält.</param>
        public ResxTranslationProvider(string p_BaseName, System.Reflection.Assembly p_Assembly)
        {
            m_ResourceManager = new System.Resources.ResourceManager(p_BaseName, p_Assembly);
        }

        /// <summary>
        /// Übersetzt in die aktuelle UI-Sprache des Threads.
        /// </summary>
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
