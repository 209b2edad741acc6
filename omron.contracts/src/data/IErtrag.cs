/*
 * Describes XML-serializable totals with a list of per-Verschaltung entries. Gesamtumsatz and
 * CO2Vermieden are getter-only, so callers cannot set them.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IErtrag : IXmlSerializable
    {
        Double Gesamtertrag { get; set; }
        Double Gesamtumsatz { get; }
        Double CO2Vermieden { get; }
        double PerformanceRatio { get; set; }
        List<IVerschaltungsErtrag> VerschaltungsErtraege { get; set; }
    }
}
