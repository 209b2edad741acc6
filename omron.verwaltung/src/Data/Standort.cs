/*
 * Describes one location by its id, category id, raw-data id and localized names, all stored as
 * attributes of one XML element. Names are keyed by language tag, and on reading any attribute
 * whose name is a known culture tag becomes a name entry.
 */
using System;
using System.Collections.Generic;

using System.Xml.Serialization;

using omron.contracts.data;
using System.Xml;
using System.Collections;
using System.Globalization;
using Galnelio.Common.Ressource;
using System.Linq;

namespace omron.verwaltung.data
{
public class Standort : IStandort, IXmlSerializable 

{
    #region Properties

    public string Id { get; set; }

    public string KategorieId { get; set; }

    public string RohdatenId { get; set; }

    public IDictionary<string, string> Names { get; set; }
    #endregion

    public Standort()
    {
	Id = String.Empty;
	KategorieId = String.Empty;
	RohdatenId = String.Empty;
	Names = new Dictionary<string, string>();
    }

    #region IXmlSerializable
    public System.Xml.Schema.XmlSchema GetSchema()
    {
	throw new NotSupportedException();
    }

    public void ReadXml(XmlReader p_Reader)
    {
	// Walks the attributes without consuming the element, leaving the reader on an attribute; the
	// Read that StandortProjekt does afterwards moves past the element.
	while (p_Reader.MoveToNextAttribute())
	{
	    switch (p_Reader.Name)
	    {
		case "Id":
		    Id = p_Reader.Value;
		    break;
		case "RohdatenId":
		    RohdatenId = p_Reader.Value;
		    break;
		case "KategorieId":
		    KategorieId = p_Reader.Value;
		    break;
		default:
		    // An attribute such as de-DE or en is kept only if some culture has exactly that IETF
		    // tag; other unknown attributes are ignored.
		    CultureInfo[] cultures = CultureInfo.GetCultures(CultureTypes.AllCultures);
		    if (cultures.Count(ci => ci.IetfLanguageTag.Equals(p_Reader.Name)) > 0)
		    {
			Names.Add(p_Reader.Name, p_Reader.Value);
		    }
		    break;
	    }
	}
    }

    /// <summary>
    /// Writes the language names as attributes named by their keys, so each key must be a valid XML
    /// attribute name.
    /// </summary>
    public void WriteXml(XmlWriter p_Writer)
    {
	p_Writer.WriteStartElement("Standort");

	p_Writer.WriteAttributeString("Id", Id);
	p_Writer.WriteAttributeString("RohdatenId", RohdatenId);
	p_Writer.WriteAttributeString("KategorieId", KategorieId);

	foreach (KeyValuePair<string, string> item in Names)
	{
	    p_Writer.WriteAttributeString(item.Key, item.Value);
	}

	p_Writer.WriteEndElement();
    }
    #endregion
}
}
