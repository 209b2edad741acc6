/*
 * Describes an XML-serializable pair of Projektname and Land strings.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IProjektdaten : IXmlSerializable
    {
        String Projektname { get; set; }
        String Land        { get; set; }
    }
}
