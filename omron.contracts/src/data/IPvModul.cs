/*
 * Describes an XML-serializable module reference made of its Hersteller and an ArtNr.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IPvModul : IXmlSerializable
    {
        IHersteller Hersteller { get; set; }
        String      ArtNr     { get; set; }
    }
}
