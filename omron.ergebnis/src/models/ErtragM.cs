/*
 * Holds totals for display: overall and specific yield, revenue, overall performance ratio and
 * avoided CO2 emissions, all settable doubles with no logic.
 */
using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Ertragssummen zur Anzeige.
    /// </summary>
    public class ErtragM : IErtragM
    {
        public double ErtragGesamt { get; set; }
        public double ErtragSpezifischGesamt { get; set; }
        public double UmsatzGesamt { get; set; }
        public double PerformanceRatioGesamt { get; set; }
        public double Co2EmissionenVermieden { get; set; }
    }
}
