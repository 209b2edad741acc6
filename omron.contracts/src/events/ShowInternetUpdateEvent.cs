/*
 * Prism event with an untyped object payload and no members of its own.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ShowInternetUpdateEvent : CompositePresentationEvent<object>
    {
    }
}
