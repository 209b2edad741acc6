/*
 * Describes an XML-serializable result for each Index. SpezErtrag is getter-only, so implementers
 * must derive or hold it themselves.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IVerschaltungsErtrag : IXmlSerializable
    {
        int    Index { get; set; }
        double Ertrag { get; set; }
        double PerformanceRatio { get; set; }
        double ACGesamtleistung { get; set; }
        double SpezErtrag { get; }
    }
}
