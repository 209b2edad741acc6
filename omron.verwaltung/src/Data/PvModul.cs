/*
 * Holds a module's article number and manufacturer and can only be written to XML; reading and
 * schema requests throw NotSupportedException.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using omron.contracts.data;
using Galnelio.Common.Ressource;

namespace omron.verwaltung.data
{
public class PvModul : IPvModul, IXmlSerializable 
{
    #region Properties

    public IHersteller Hersteller { get; set; }

    public string ArtNr { get; set; }
    #endregion

    #region IXmlSerializable Members

    public System.Xml.Schema.XmlSchema GetSchema()
    {
	throw new NotSupportedException();
    }

    public void ReadXml(XmlReader p_Reader)
    {
	throw new NotSupportedException();
    }

    public void WriteXml(XmlWriter p_Writer)
    {
	// Writes ArtNr, then a Hersteller element that stays empty when no manufacturer is set; a set
	// Hersteller must implement IXmlSerializable or the cast throws.
	p_Writer.WriteElementString("ArtNr", ArtNr);
	p_Writer.WriteStartElement("Hersteller");
	if (Hersteller != null)
	{
	    ((IXmlSerializable) Hersteller).WriteXml(p_Writer);
	}
	p_Writer.WriteEndElement();
    }
    #endregion

}
}
