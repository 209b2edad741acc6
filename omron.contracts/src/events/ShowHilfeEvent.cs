/*
 * Prism event carrying a String; the class declares no members of its own.
 */
using System;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ShowHilfeEvent : CompositePresentationEvent<String>
    {

    }
}
