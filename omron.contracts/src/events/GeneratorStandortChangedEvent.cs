/*
 * Prism event with an object payload, so subscribers get no typed change details.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class GeneratorStandortChangedEvent : CompositePresentationEvent<object>
    {
    }
}
