/*
 * Prism event carrying a DataList, the same type that StarteAuslegung returns.
 */
using Galnelio.Auslegung.Kombination;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class AuslegungAbgeschlossenEvent : CompositePresentationEvent<DataList>
    {
    }
}
