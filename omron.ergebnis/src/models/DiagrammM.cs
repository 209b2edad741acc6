using Galnelio.Auslegung;
using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Diagrammdaten: gewählte Verschaltung, aktueller MPP-Tracker (ab 0) und Temperaturbereich.
    /// </summary>
    public class DiagrammM : IDiagrammM
    {
        public int AktuellerMppt { get; set; }
        public double TemperaturMin { get; set; }
        public double TemperaturMax { get; set; }
        public Verschaltung Verschaltung { get; set; }
    }
}
