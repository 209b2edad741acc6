using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Summen der Anlage; Leistungen in W, Ertrag in kWh, Performance Ratio in Prozent.
    /// </summary>
    public class ErgebnisProjektM : IErgebnisProjektM
    {
        public double PvLeistungGesamt { get; set; }
        public double ScheinleistungGesamt { get; set; }
        public double AcLeistungGesamt { get; set; }
        public double LeistungsverhaeltnisGesamt { get; set; }
        public double ErtragGesamt { get; set; }
        public double ErtragSpezGesamt { get; set; }
        public double UmsatzGesamt { get; set; }
        public double PerformanceRatioGesamt { get; set; }
        public double CoZweiEmissionVermieden { get; set; }
    }
}
