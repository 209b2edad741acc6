/*
 * Describes a part of a PV generator: module count, tilt, orientation, the module's manufacturer
 * and article number, and optionally a full module object. It writes these as child elements with
 * invariant-culture numbers and reads them back in any order, resolving the module through the
 * static Unity container. Equality checks the numbers and strings but not the module object.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.models;
using Galnelio.Common.Ressource;

namespace omron.verwaltung.data
{
public class Teilgenerator : ITeilgenerator, IXmlSerializable
{

    #region Properties

    /// <summary>
    /// Shared by all instances, and used only for Modul elements; it must be set before ReadXml
    /// meets one.
    /// </summary>
    public static IUnityContainer UnityContainer { get; set; }

    public string PvModulHersteller { get; set; }

    public string PvModulSolSArtNr { get; set; }

    public int Modulanzahl { get; set; }

    public double Neigung { get; set; }

    public double Ausrichtung { get; set; }

    public IPvModulM Modul { get; set; }     
    #endregion

    #region IXmlSerializable
    public System.Xml.Schema.XmlSchema GetSchema()
    {
	throw new NotSupportedException();
    }

    public void ReadXml(XmlReader p_Reader)
    {
	// A self-closing element is consumed and leaves all values unchanged.
	if (p_Reader.IsEmptyElement)
	{
	    p_Reader.ReadElementString();
	    return;
	}

	var elementName = p_Reader.LocalName;
	p_Reader.ReadStartElement(elementName);
	while (!(p_Reader.LocalName == elementName && p_Reader.NodeType == XmlNodeType.EndElement))
	{
	    // After stepping over a non-element node, the switch still runs on the new node; the
	    // default case ignores non-elements, so the loop simply checks again.
	    if (p_Reader.NodeType != XmlNodeType.Element && !p_Reader.Read())
	    {
		break;
	    }
	    switch (p_Reader.LocalName)
	    {
		case "Modulanzahl":
		    Modulanzahl = p_Reader.ReadElementContentAsInt();
		    break;
		case "Neigung":
		    Neigung = p_Reader.ReadElementContentAsDouble();
		    break;
		case "Ausrichtung":
		    Ausrichtung = p_Reader.ReadElementContentAsDouble();
		    break;
		case "PvModulHersteller":
		    PvModulHersteller = p_Reader.ReadElementContentAsString();
		    break;
		case "PvModulSolSArtNr":
		    PvModulSolSArtNr = p_Reader.ReadElementContentAsString();
		    break;
		case "Modul":
		    // The resolved module's ReadXml must move the reader past the Modul element, or the
		    // loop keeps seeing it.
		    Modul = UnityContainer.Resolve<IPvModulM>();
		    ((IXmlSerializable)Modul).ReadXml(p_Reader);
		    break;
		default:
		    // Skip drops an unknown element together with its children.
		    if (p_Reader.NodeType == XmlNodeType.Element)
		    {
			p_Reader.Skip();
		    }
		    break;
	    }
	}
    }

    public void WriteXml(XmlWriter p_Writer)
    {
	// Invariant culture keeps the decimal point, e.g. 30.5, which ReadElementContentAsDouble
	// expects; a culture such as de-DE would write 30,5.
	p_Writer.WriteElementString("Modulanzahl", Modulanzahl.ToString(System.Globalization.CultureInfo.InvariantCulture));
	p_Writer.WriteElementString("Neigung", Neigung.ToString(System.Globalization.CultureInfo.InvariantCulture));
	p_Writer.WriteElementString("Ausrichtung", Ausrichtung.ToString(System.Globalization.CultureInfo.InvariantCulture));
	p_Writer.WriteElementString("PvModulHersteller", PvModulHersteller);
	p_Writer.WriteElementString("PvModulSolSArtNr", PvModulSolSArtNr);

	if (Modul != null)
	{
	    p_Writer.WriteStartElement("Modul");
	    ((IXmlSerializable)Modul).WriteXml(p_Writer);
	    p_Writer.WriteEndElement();
	}
    }
    #endregion

    public override bool Equals(object obj)
    {
        var tg = obj as Teilgenerator;
	
	if(tg == null)
	{
	    return false;
	}

	// Differences up to double.Epsilon, the smallest positive double, count as equal, so in
	// practice the values must be identical: 180 and 180.0001 differ.
	if (Math.Abs(Ausrichtung - tg.Ausrichtung) > double.Epsilon)
	{
	    return false;
	}
	if(this.Modulanzahl != tg.Modulanzahl)
	{
	    return false;
	}
	if (Math.Abs(Neigung - tg.Neigung) > double.Epsilon)
	{
	    return false;
	}
	if (string.Equals(PvModulHersteller, tg.PvModulHersteller) == false)
	{
	    return false;
	}
	if (string.Equals(PvModulSolSArtNr, tg.PvModulSolSArtNr) == false)
	{
	    return false;
	}

	return true;
    }
}
}
