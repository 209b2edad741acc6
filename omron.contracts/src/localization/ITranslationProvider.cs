/*
 * Translates a string key to an Object and lists the cultures it supports.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace omron.contracts.localization
{
    public interface ITranslationProvider
    {
        Object Translate(String p_Key);

        IEnumerable<CultureInfo> SupportedCultures { get; } 
    }
}
