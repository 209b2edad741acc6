/*
 * Holds project-wide double totals for Leistung, Ertrag, Umsatz, PerformanceRatio and
 * CoZweiEmissionVermieden. Unlike IErtrag, where Umsatz and CO2 are getter-only, every property
 * here is settable.
 */
using System;

namespace omron.contracts.models
{
    public interface IErgebnisProjektM
    {
        Double PvLeistungGesamt             { get; set; }
        Double ScheinleistungGesamt         { get; set; }
        Double AcLeistungGesamt             { get; set; }
        Double LeistungsverhaeltnisGesamt   { get; set; }
        Double ErtragGesamt                 { get; set; }
        Double ErtragSpezGesamt             { get; set; }
        Double UmsatzGesamt                 { get; set; }
        Double PerformanceRatioGesamt       { get; set; }
        Double CoZweiEmissionVermieden      { get; set; }
    }
}
