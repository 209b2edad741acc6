/*
 * Holds five settable double totals, matching IErtrag's Gesamtertrag, Gesamtumsatz and
 * CO2Vermieden but without XML serialization.
 */
using System;

namespace omron.contracts.models
{
    public interface IErtragM
    {
        Double ErtragGesamt               { get; set; }
        Double ErtragSpezifischGesamt     { get; set; }
        Double UmsatzGesamt               { get; set; }
        Double PerformanceRatioGesamt     { get; set; }
        Double Co2EmissionenVermieden     { get; set; }
    }
}
