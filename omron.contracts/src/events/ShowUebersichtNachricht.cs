/*
 * Prism event carrying a Tuple of a String, a ResourceManager and a WPF Brush, the same payload as
 * ShowUebersichtMeldung.
 */
using System;
using System.Resources;
using System.Windows.Media;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    public class ShowUebersichtNachricht : CompositePresentationEvent<Tuple<String, ResourceManager, Brush>>
    {
    }
}
