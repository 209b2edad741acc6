/*
 * Prism event with an Object payload, so publishers may pass null.
 */
using System;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class CloseMainWindowEvent : CompositePresentationEvent<Object>
    {
    }
}
