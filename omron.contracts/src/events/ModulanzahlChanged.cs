using System;
using Microsoft.Practices.Prism.Events;

namespace omron.contracts.events
{
    /// <summary>
    /// Parameter:
    /// Item1 = GeneratorNummer
    /// Item2 = Anzahl
    /// </summary>
    public class ModulanzahlChanged : CompositePresentationEvent<Tuple<int, int>>
    {
    }
}
