/*
 * Prism event carrying a Tuple of a String, a ResourceManager and a WPF Brush, the same payload as
 * ShowUebersichtNachricht.
 */
using System;
using System.Resources;
using System.Windows.Media;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ShowUebersichtMeldung : CompositePresentationEvent<Tuple<String, ResourceManager, Brush>>
    {
    }
}
