/*
 * Prism event typed on object, so any payload, including null, can be published.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ClearHilfeNachrichtenEvent : CompositePresentationEvent<object>
    {
    }
}
