/*
 * Prism event carrying a double, which as a value type can never be null.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class EinstrahlungAngepasstEvent : CompositePresentationEvent<double>
    {
    }
}
