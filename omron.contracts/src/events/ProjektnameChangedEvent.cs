/*
 * Prism event carrying a string, the same type as IProjektdaten.Projektname.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ProjektnameChangedEvent : CompositePresentationEvent<string>
    {
        
    }
}
