/*
 * Holds one site's weather record as a plain settable object: position, height, three zone names,
 * and two tables keyed by integer month for irradiation and temperature.
 */
using System.Collections.Generic;
using omron.contracts.models;

namespace omron.verwaltung.models
{
    /// <summary>
    /// Wetterdaten eines Standorts: Lage, Zonen und je Monat (1 bis 12) Einstrahlung und Temperatur.
    /// </summary>
    public class RohdatenM : IRohdatenM
    {
        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public RohdatenM()
        {
            // Strings start empty and both tables start as empty dictionaries, so a new record has
            // no null members until a caller assigns one.
            Id = string.Empty;
            Zeitzone = string.Empty;
            Truebungszone = string.Empty;
            Temperaturzone = string.Empty;
            Einstrahlungen = new Dictionary<int, double>();
            Temperaturen = new Dictionary<int, double>();
        }

        public string Id { get; set; }

        public double Breitengrad { get; set; }

        public double Laengengrad { get; set; }

        public double HNN { get; set; }

        public string Zeitzone { get; set; }

        public string Truebungszone { get; set; }

        public string Temperaturzone { get; set; }

        public IDictionary<int, double> Einstrahlungen { get; set; }

        public IDictionary<int, double> Temperaturen { get; set; }
    }
}
