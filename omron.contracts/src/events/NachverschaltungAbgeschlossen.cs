/*
 * Prism event carrying an IVerschaltungM, the type that IAuslegungsService.VerschalteNach returns.
 */
using omron.contracts.models;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class NachverschaltungAbgeschlossen : CompositePresentationEvent<IVerschaltungM>
    {
    }
}
