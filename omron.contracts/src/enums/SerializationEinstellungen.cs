using System;
using omron.contracts.data;

namespace omron.contracts.enums
{
    /// <summary>
    /// Flags, so values may be combined, e.g. Verschluesselt | Komprimiert = 6.
    /// </summary>
    [Flags]
    public enum SerializationEinstellungen
    {
        Klartext = 1, // Text wird nicht verändert
        Verschluesselt = 2, // Text ist verschlüsselt
        Komprimiert = 4
    }
}
