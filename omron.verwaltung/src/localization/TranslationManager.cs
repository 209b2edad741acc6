using omron.contracts.localization;

namespace omron.verwaltung.localization
{
    /// <summary>
    /// TranslationManager des Moduls Verwaltung.
    /// </summary>
    public class TranslationManager : TranslationManagerBase<TranslationManager>
    {
    }

    /// <summary>
    /// TranslationProvider des Moduls Verwaltung (Ressourcen localization.Resources).
    /// </summary>
    public class TranslationProvider : ResxTranslationProvider
    {
        /// <summary>
        /// Konstruktor.
        /// </summary>
        public TranslationProvider(string p_BaseName, System.Reflection.Assembly p_Assembly)
            : base(p_BaseName, p_Assembly)
        {
        }
    }
}
