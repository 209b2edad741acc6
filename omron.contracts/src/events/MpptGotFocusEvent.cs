/*
 * Prism event carrying an int, the same type as IDiagrammM.AktuellerMppt.
 */
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class MpptGotFocusEvent : CompositePresentationEvent<int>
    {
    }
}
