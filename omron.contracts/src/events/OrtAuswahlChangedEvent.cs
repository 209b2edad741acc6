/*
 * Prism event carrying a String, the same payload type as LandAuswahlChangedEvent.
 */
using System;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class OrtAuswahlChangedEvent : CompositePresentationEvent<String>
    {
    }
}
