/*
 * Pairs a settable string Key with a read-only Object Value.
 */
using System;

namespace omron.contracts.localization
{
    public interface ITranslationData
    {
        String Key   { get; set; }
        Object Value { get; }
    }
}
