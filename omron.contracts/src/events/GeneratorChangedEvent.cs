using System;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    /// <summary>
    /// Parameter:
    /// Item1 = GeneratorNummer,
    /// Item2 = Modulanzahl,
    /// Item3 = Hersteller,
    /// Item4 = Neigung
    /// Item5 = Ausrichtung
    /// </summary>
    public class GeneratorChangedEvent : CompositePresentationEvent<Tuple<int, int, string, double, double>>
    {
    }
}
