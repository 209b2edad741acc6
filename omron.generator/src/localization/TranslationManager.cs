using omron.contracts.localization;

namespace omron.generator.localization
{
    /// <summary>
    /// TranslationManager des Moduls Generator.
    /// </summary>
    public class TranslationManager : TranslationManagerBase<TranslationManager>
    {
    }

    /// <summary>
    /// TranslationProvider des Moduls Generator (Ressourcen localization.Resources).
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
