/*
 * Prism event carrying a String, the same type as IWechselrichterOberflaecheM.Land.
 */
using System;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class LandAuswahlChangedEvent : CompositePresentationEvent<String>
    {
    }
}
