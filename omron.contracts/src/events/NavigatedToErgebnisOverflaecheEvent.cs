/*
 * Prism event with an object payload; the class adds no members.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class NavigatedToErgebnisOverflaecheEvent : CompositePresentationEvent<object>
    {
    }
}
