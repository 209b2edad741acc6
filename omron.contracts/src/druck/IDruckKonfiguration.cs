/*
 * Holds boolean switches that choose which sections to print and whether a Preview is requested.
 */
using System;

namespace omron.contracts.druck
{
    public interface IDruckKonfiguration
    {
        Boolean Auslegung { get; set; }
        Boolean Generator { get; set; }
        Boolean Projektdaten { get; set; }
        Boolean Verschaltung { get; set; }
        Boolean Ertrag { get; set; }
        Boolean Preview { get; set; }
    }
}
