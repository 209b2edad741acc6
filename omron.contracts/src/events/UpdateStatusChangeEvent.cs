/*
 * Prism event carrying a Tuple of an UpdateKategorie, a bool, a String and a second bool.
 */
using System;
using omron.contracts.enums;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class UpdateStatusChangeEvent : CompositePresentationEvent<Tuple<UpdateKategorie, bool, String, bool>>
    {
    }
}
