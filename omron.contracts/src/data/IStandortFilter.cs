/*
 * Describes an XML-serializable filter that holds only a KategorieId string.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IStandortFilter : IXmlSerializable
    {
        String KategorieId { get; set; }
    }
}
