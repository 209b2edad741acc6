/*
 * Describes an XML-serializable entry with an Id, a ParentId string and names stored in a
 * string-keyed dictionary.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IKategorie : IXmlSerializable
    {
        String                    Id       { get; set; }
        String                    ParentId { get; set; }
        IDictionary<String,String> Names   { get; set; }
    }
}
