/*
 * Keeps the current culture and a replaceable translation provider. Its Translate has the same
 * signature as the provider's and also returns Object.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace omron.contracts.localization
{
    public interface ITranslationManager
    {
        CultureInfo CurrentCulture { get; set; }
        IEnumerable<CultureInfo> SupportedCultures { get; }

        Object Translate(String p_Key);

        ITranslationProvider TranslationProvider { get; set; }
    }
}
