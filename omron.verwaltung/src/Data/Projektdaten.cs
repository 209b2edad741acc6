/*
 * Stores a project's name and country as strings and reads or writes them as the child elements
 * Projektname and Land. The caller writes the enclosing element, while ReadXml consumes that
 * element whole, including its end tag.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using omron.contracts.data;
using Galnelio.Common.Ressource;

namespace omron.verwaltung.data
{
public class Projektdaten : IProjektdaten, IXmlSerializable
{
    private string m_Projektname;

    private string m_Land;

    /// <summary>
    /// Both start as empty strings, which is what an empty element leaves in place when read.
    /// </summary>
    public Projektdaten()
    {
	m_Projektname = string.Empty;
	m_Land = string.Empty;
    }
    #region Properties

    public string Projektname
    {
	get { return m_Projektname; }
	set { m_Projektname = value; }
    }

    public string Land
    {
	get { return m_Land; }
	set { m_Land = value; }
    }
    #endregion

    #region IXmlSerializable
    public System.Xml.Schema.XmlSchema GetSchema()
    {
	throw new NotSupportedException();
    }

    public void ReadXml(XmlReader p_Reader)
    {
	// A self-closing element is consumed and leaves both values unchanged.
	if (p_Reader.IsEmptyElement)
	{
	    p_Reader.ReadElementString();
	    return;
	}

	var elementName = p_Reader.LocalName;
	p_Reader.ReadStartElement(elementName);

	while (!(p_Reader.LocalName == elementName && p_Reader.NodeType == XmlNodeType.EndElement))
	{
	    if (p_Reader.NodeType != XmlNodeType.Element && !p_Reader.Read())
	    {
		break;
	    }

	    if (p_Reader.NodeType == System.Xml.XmlNodeType.Element)
	    {
		switch (p_Reader.LocalName)
		{
		    case "Projektname":
			Projektname = p_Reader.ReadElementContentAsString();
			break;
		    case "Land":
			Land = p_Reader.ReadElementContentAsString();
			break;

		    default:
			// Skips an unknown child; ReadElementString accepts only elements with text content.
			p_Reader.ReadElementString();
			break;
		}
	    }
	}
	// Consumes the wrapper's end tag so the caller resumes on the next sibling.
	if (p_Reader.NodeType == XmlNodeType.EndElement)
	{
	    p_Reader.ReadEndElement();
	}
    }

    public void WriteXml(XmlWriter p_Writer)
    {
	p_Writer.WriteElementString("Projektname", Projektname);
	p_Writer.WriteElementString("Land", Land);
    }

    /// <summary>
    /// Matches any Projektdaten, subclasses included, whose country and name are equal by ordinal
    /// comparison; two null values count as equal.
    /// </summary>
    public override bool Equals(Object obj)
    {
	var pd = obj as Projektdaten;

	if (pd == null)
	{
	    return false;
	}
	if(string.Equals(Land, pd.Land)==false)
	{
	    return false;
	}
	if (string.Equals(Projektname, pd.Projektname) == false)
	{
	    return false;
	}

	return true;
    }
    #endregion


}
}
