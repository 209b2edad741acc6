/*
 * Prism event with an object payload. It is a separate type from SpeichereDatenEvent, although
 * both carry object.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ProjektSpeichernEvent : CompositePresentationEvent<object>
    {

    }
}
