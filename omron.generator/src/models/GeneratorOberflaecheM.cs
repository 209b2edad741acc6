/*
 * Auto-property data holder implementing IGeneratorOberflaecheM for the generator page; each value
 * is stored as set, with no range checks or change notification, so any validation lies with
 * whoever fills it.
 */
using System;
using omron.contracts.enums;
using omron.contracts.models;

namespace omron.generator.models
{
    /// <summary>
    /// Datenmodell der Generatoroberfläche: Projektname, Standort und die Grenzwerte des Generators.
    /// </summary>
    public class GeneratorOberflaecheM : IGeneratorOberflaecheM
    {
        public String Projektname { get; set; }

        public String Ort { get; set; }

        public Double Phasenschieflast { get; set; }

        /// <summary>
        /// This flag is stored independently of the Phasenschieflast value and of
        /// PhasenschieflastGlobal.
        /// </summary>
        public Boolean PhasenschieflastBeachten { get; set; }

        public Double Einstrahlung { get; set; }

        public Double Breitengrad { get; set; }

        public Double Laengengrad { get; set; }

        public Double ModultemperaturMin { get; set; }

        public Double ModultemperaturMax { get; set; }

        public Double PhasenschieflastGlobal { get; set; }

        public CosPhiArt BlindleistungsFaktor { get; set; }

        public Double CosPhi { get; set; }

        public Double LeistungsverhaeltnisMin { get; set; }

        public Double LeistungsverhaeltnisMax { get; set; }

        public Boolean DenmarkKp100LOnly { get; set; }

        /// <summary>
        /// Nothing here keeps EinstrahlungsAnpassung between EinstrahlungsAnpassungMin and
        /// EinstrahlungsAnpassungMax, and nothing orders the three.
        /// </summary>
        public Double EinstrahlungsAnpassungMin { get; set; }

        public Double EinstrahlungsAnpassungMax { get; set; }

        public Double EinstrahlungsAnpassung { get; set; }
    }
}
