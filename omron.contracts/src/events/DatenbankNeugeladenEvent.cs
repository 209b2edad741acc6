/*
 * Prism event with an object payload that carries no typed data to subscribers.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class DatenbankNeugeladenEvent : CompositePresentationEvent<object>
    {
        
    }
}
