/*
 * Declares two Prism events, one carrying a Warnmeldung and one with an object payload.
 */
using omron.contracts.enums;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class WarnungEvent : CompositePresentationEvent<Warnmeldung>
    {
    }

    public class ClearWarnungEvent : CompositePresentationEvent<object>
    {
    }
}
