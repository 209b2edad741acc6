/*
 * Prism event with an object payload, a separate type from ProjektSpeichernEvent.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class SpeichereDatenEvent : CompositePresentationEvent<object>
    {
    }
}
