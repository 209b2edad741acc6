/*
 * Prism event with an untyped object payload, the counterpart by name of ShowUebersichtNachricht.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ClearUebersichtNachricht : CompositePresentationEvent<object>
    {
    }
}
