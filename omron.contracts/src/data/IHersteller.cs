/*
 * Describes an XML-serializable record with a string Id and a Name.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IHersteller : IXmlSerializable
    {
        String Id   { get; set; }
        String Name { get; set; }
    }
}
