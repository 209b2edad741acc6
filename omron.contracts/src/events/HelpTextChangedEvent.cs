/*
 * Prism event carrying a Tuple of a ResourceManager and a string.
 */
using System;
using System.Resources;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class HelpTextChangedEvent : CompositePresentationEvent<Tuple<ResourceManager, string>>
    {

    }
}
