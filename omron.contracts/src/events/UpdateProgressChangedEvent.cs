/*
 * Prism event carrying a Tuple of an UpdateKategorie and a double value.
 */
using System;
using omron.contracts.enums;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class UpdateProgressChangedEvent : CompositePresentationEvent<Tuple<UpdateKategorie, double>>
    {
    }
}
