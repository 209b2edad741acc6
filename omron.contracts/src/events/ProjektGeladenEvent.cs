/*
 * Prism event carrying an IProjekt, the same payload type as ErtragGeladenEvent.
 */
using omron.contracts.data;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ProjektGeladenEvent : CompositePresentationEvent<IProjekt>
    {
    }
}
