/*
 * Auto-property data holder implementing IGeneratorM; every value is stored exactly as set, with
 * no checks and no change notification.
 */
using System;
using omron.contracts.models;

namespace omron.generator.models
{
    /// <summary>
    /// Datenmodell eines Teilgenerators (Dach): Modul, Modulanzahl, Neigung und Ausrichtung.
    /// </summary>
    public class GeneratorM : IGeneratorM
    {
        public int Nummer { get; set; }

        public String GeneratorBezeichnung { get; set; }

        public String ModulHersteller { get; set; }

        public String ModulTyp { get; set; }

        /// <summary>
        /// Modul holds the module object separately from the ModulHersteller and ModulTyp strings,
        /// and nothing here keeps them in step.
        /// </summary>
        public IPvModulM Modul { get; set; }

        public int ModulAnzahl { get; set; }

        public Double Neigung { get; set; }

        public Double Ausrichtung { get; set; }
    }
}
