/*
 * Prism event carrying an IWechselrichterM, the element type of IProjekt.Wechselrichter.
 */
using omron.contracts.models;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class WechselrichterAuswahlChangedEvent : CompositePresentationEvent<IWechselrichterM>
    {
    }
}
