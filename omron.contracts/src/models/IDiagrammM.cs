/*
 * Holds a Verschaltung with an int AktuellerMppt and a temperature Min/Max pair;
 * IDiagrammService.GetModel returns this type.
 */
using Galnelio.Auslegung;
using System;

namespace omron.contracts.models
{
    public interface IDiagrammM
    {
        int        AktuellerMppt    { get; set; }
        Double     TemperaturMin    { get; set; }
        Double     TemperaturMax    { get; set; }
        Verschaltung Verschaltung { get; set; }
    }
}
