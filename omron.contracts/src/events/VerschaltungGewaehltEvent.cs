/*
 * Prism event carrying the imported Verschaltung type, which IDiagrammM and IVerschaltungM also
 * hold.
 */
using Galnelio.Auslegung;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class VerschaltungGewaehltEvent : CompositePresentationEvent<Verschaltung>
    {
    }
}
