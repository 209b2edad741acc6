/*
 * Describes an XML-serializable location entry that refers to its Rohdaten and Kategorie by string
 * ids and keeps names in a string-keyed dictionary.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace omron.contracts.data
{
    public interface IStandort : IXmlSerializable
    {
        String                    Id          { get; set; }
        String                    RohdatenId  { get; set; }
        String                    KategorieId { get; set; }
        IDictionary<String,String> Names       { get; set; }
    }
}
