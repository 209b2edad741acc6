/*
 * Prism event with an untyped object payload, the counterpart by name of ShowUebersichtMeldung.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ClearUebersichtMeldung : CompositePresentationEvent<object>
    {
    }
}
