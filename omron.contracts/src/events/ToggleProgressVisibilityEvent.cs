/*
 * Prism event carrying a bool value rather than an object payload.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ToggleProgressVisibilityEvent : CompositePresentationEvent<bool>
    {
    }
}
