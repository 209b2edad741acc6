/*
 * Describes an XML-serializable object holding one standort and a dictionary of Teilgenerator
 * entries keyed by int.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IGenerator : IXmlSerializable
    {
        IGeneratorStandort               GeneratorStandort  { get; set; }
        Dictionary<int, ITeilgenerator>  TeilGeneratorListe { get; set; }
    }
}
