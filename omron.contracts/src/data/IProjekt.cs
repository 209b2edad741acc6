/*
 * Groups one project's parts into an XML-serializable object: Projektdaten, a list of
 * Wechselrichter models, the generator, the imported Kombination Data and the Ertrag.
 */
using System.Collections.Generic;
using System.Xml.Serialization;
using omron.contracts.models;
using Galnelio.Auslegung.Kombination;

namespace omron.contracts.data
{
    public interface IProjekt : IXmlSerializable
    {
        IProjektdaten                   Projektdaten   { get; set; }
        List<IWechselrichterM>          Wechselrichter { get; set; }
        IGenerator                      Generator      { get; set; }
        Data                            Kombination    { get; set; }
        IErtrag                         Ertrag         { get; set; }
    }
}
