using System;
using omron.contracts.druck;

namespace omron.druck.models
{
    /// <summary>
    /// Welche Teile des Berichts gedruckt werden; das Menü setzt nur Preview, daher ist jeder Teil
    /// zunächst eingeschaltet.
    /// </summary>
    public class DruckKonfiguration : IDruckKonfiguration
    {
        public DruckKonfiguration()
        {
            Auslegung = true;
            Generator = true;
            Projektdaten = true;
            Verschaltung = true;
            Ertrag = true;
        }

        public Boolean Auslegung { get; set; }
        public Boolean Generator { get; set; }
        public Boolean Projektdaten { get; set; }
        public Boolean Verschaltung { get; set; }
        public Boolean Ertrag { get; set; }
        public Boolean Preview { get; set; }
    }
}
