/*
 * Prism event whose subscribers receive an IHilfeNachricht payload when it is published.
 */
using omron.contracts.data;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class AddHilfeNachrichtEvent : CompositePresentationEvent<IHilfeNachricht>
    {
    }
}
