/*
 * Prism event carrying a CultureInfo, the type that ITranslationManager.CurrentCulture uses.
 */
using System.Globalization;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class SpracheChangedEvent : CompositePresentationEvent<CultureInfo>
    {
    }
}
