/*
 * Prism event that publishes an imported Kombination Data object to its subscribers.
 */
using Galnelio.Auslegung.Kombination;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class AktualisiereErgebnisProjektEvent : CompositePresentationEvent<Data>
    {
    }
}
