/*
 * Bundles the raw data, categories and locations of a location collection with its product name,
 * XML revision and version. WriteXml puts the header as attributes on the element the caller has
 * opened, followed by three container elements: Rohdaten, Kategorien and Standorte. ReadXml takes
 * the header from the StandortProjekt element, then walks its whole subtree and hands each Item,
 * Kategorie and Standort element to a new object whose ReadXml reads it.
 */
using System;
using System.Collections.Generic;

using System.Xml.Serialization;

using omron.contracts.data;
using System.Xml;
using Galnelio.Common.Ressource;

namespace omron.verwaltung.data
{
[Serializable]
public class StandortProjekt : IStandortProjekt, IXmlSerializable 
{
    #region Properties

    public string Produkt { get; set; }

    public int XmlRevision { get; set; }

    public Version Version { get; set; }

    public List<IKategorie> KategorieListe { get; set; }

    public List<IRohdaten> RohdatenListe { get; set; }

    public List<IStandort> StandortListe { get; set; }
    #endregion

    /// <summary>
    /// Defaults are revision 1 and version 1.0, with empty lists.
    /// </summary>
    public StandortProjekt()
    {
	Produkt = string.Empty;
	XmlRevision = 1;
	Version = new Version("1.0");

	KategorieListe = new List<IKategorie>();
	RohdatenListe = new List<IRohdaten>();
	StandortListe = new List<IStandort>();
    }

    #region IXmlSerializable
    public System.Xml.Schema.XmlSchema GetSchema()
    {
	throw new NotSupportedException();
    }

    /// <summary>
    /// The reader must be on the StandortProjekt start element, since ReadStartElement checks that
    /// name. The Version constructor throws if the Version attribute is missing or malformed.
    /// </summary>
    public void ReadXml(XmlReader p_Reader)
    {
	string localNode = "StandortProjekt";
	Produkt = p_Reader.GetAttribute("Produkt");
	XmlRevision = XmlConvert.ToInt32(p_Reader.GetAttribute("XMLRevision"));
	Version = new Version(p_Reader.GetAttribute("Version"));

	p_Reader.ReadStartElement(localNode);
	// The loop switches on the name alone, so a container's start and end tags share a case. Only
	// the start tag replaces the list, which means a later container of the same kind discards the
	// items read before it.
	while (!(p_Reader.LocalName.Equals(localNode) && p_Reader.NodeType == XmlNodeType.EndElement))
	{
	    switch (p_Reader.LocalName)
	    {
		case "Rohdaten":
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			RohdatenListe = new List<IRohdaten>();
		    }
		    p_Reader.Read();
		    break;
		case "Item":
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			// Rohdaten.ReadXml reads only attributes, so the Read after it is what moves past the
			// Item element.
			Rohdaten rohdaten = new Rohdaten();
			rohdaten.ReadXml(p_Reader);

			RohdatenListe.Add(rohdaten);
			p_Reader.Read();
		    }
		    break;
		case "Kategorien":
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			KategorieListe = new List<IKategorie>();
		    }
		    p_Reader.Read();
		    break;
		case "Kategorie":
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			Kategorie kategorie = new Kategorie();
			kategorie.ReadXml(p_Reader);
			KategorieListe.Add(kategorie);
			p_Reader.Read();
		    }
		    break;
		case "Standorte":
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			StandortListe = new List<IStandort>();
		    }
		    p_Reader.Read();
		    break;
		case "Standort":
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			// Same pattern as Item: Standort.ReadXml leaves the reader on an attribute, and the
			// following Read moves on.
			Standort standort = new Standort();
			standort.ReadXml(p_Reader);
			StandortListe.Add(standort);
			p_Reader.Read();
		    }
		    break;
		default:
		    p_Reader.Read();
		    break;
	    }
	}
    }

    /// <summary>
    /// Writes no start element of its own; each contained object writes its own element, and every
    /// list is written as a container even when empty.
    /// </summary>
    public void WriteXml(XmlWriter writer)
    {
	writer.WriteAttributeString("Produkt", Produkt);
	writer.WriteAttributeString("XMLRevision", XmlConvert.ToString(XmlRevision));
	writer.WriteAttributeString("Version", Version.ToString());

	//Rohdatenliste
	writer.WriteStartElement("Rohdaten");
	foreach (var rohdaten in RohdatenListe)
	{
	    ((IXmlSerializable)rohdaten).WriteXml(writer);
	}
	writer.WriteEndElement();

	//Kategorieliste
	writer.WriteStartElement("Kategorien");
	foreach (var kategorie in KategorieListe)
	{
	    ((IXmlSerializable)kategorie).WriteXml(writer);
	}
	writer.WriteEndElement();

	//Standortliste
	writer.WriteStartElement("Standorte");
	foreach (var standort in StandortListe)
	{
	    ((IXmlSerializable)standort).WriteXml(writer);
	}
	writer.WriteEndElement();
    }
    #endregion
}
}
