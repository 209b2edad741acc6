/*
 * Keeps location weather data (coordinates, height, zone identifiers and monthly Einstrahlung and
 * Temperatur values) and maps it to a single XML element whose values are all attributes. The
 * twelve monthly attribute names are built from the German month names with umlauts replaced, so
 * reading and writing must generate names the same way. StandortProjekt builds these objects from
 * its Item elements.
 */
using System;
using System.Collections.Generic;

using System.Xml.Serialization;

using omron.contracts.data;
using System.Xml;
using System.Globalization;
using Galnelio.Common.Ressource;

namespace omron.verwaltung.data
{
public static class StringExtension
{
    /// <summary>
    /// Replaces only lowercase ä, ü, ö and ß; for example "März" becomes "Maerz", while an
    /// uppercase Ä stays unchanged.
    /// </summary>
    public static string ReplaceUmlaute(this String p_String)
    {
	return p_String.Replace("ä", "ae").Replace("ü", "ue").Replace("ö", "oe").Replace("ß", "ss");
    }
}

public class Rohdaten : IRohdaten, IXmlSerializable 
{
    #region Properties

    public string Id { get; set; }

    public double Breitengrad { get; set; }

    public double Laengengrad { get; set; }

    public double HNN { get; set; }

    public string Temperaturzone { get; set; }

    public string Truebungszone { get; set; }

    public string Zeitzone { get; set; }

    /// <summary>
    /// Keyed by month number 1 to 12.
    /// </summary>
    public Dictionary<int, double> Einstrahlungen { get; set; }

    public Dictionary<int, double> Temperaturen { get; set; }
    #endregion

    public Rohdaten()
    {
	Id = String.Empty;
	Breitengrad = 0;
	Laengengrad = 0;
	HNN = 0;
	Temperaturzone = String.Empty;
	Truebungszone = String.Empty;
	Zeitzone = String.Empty;
	Einstrahlungen = new Dictionary<int, double>();
	Temperaturen = new Dictionary<int, double>();
    }

    #region IXmlSerializable

    public System.Xml.Schema.XmlSchema GetSchema()
    {
	throw new NotSupportedException();
    }

    /// <summary>
    /// Reads attributes only and leaves the reader on the element, so the caller must advance past
    /// it. Values go into the existing dictionaries with Add, which throws if a month key is
    /// already present, so this suits a fresh instance. Numbers use XmlConvert's
    /// culture-independent format.
    /// </summary>
    public void ReadXml(XmlReader p_Reader)
    {
	CultureInfo ci = new CultureInfo("de-DE");

	Id = p_Reader.GetAttribute("Id");
	Laengengrad = XmlConvert.ToDouble(p_Reader.GetAttribute("GeoLaengengrad"));
	Breitengrad = XmlConvert.ToDouble(p_Reader.GetAttribute("GeoBreitengrad"));
	HNN = XmlConvert.ToDouble(p_Reader.GetAttribute("HNN"));

	Temperaturzone = p_Reader.GetAttribute("Temperaturzone_id");
	Truebungszone = p_Reader.GetAttribute("Truebungszone_id");
	Zeitzone = p_Reader.GetAttribute("Zeitzone");

	for (int i = 0; i < 12; i++)
	{
	    // For i = 2 the month is März, giving the attributes Einstrahlung_Maerz and
	    // Temperatur_Maerz.
	    string monthName = ci.DateTimeFormat.GetMonthName(i+1).ReplaceUmlaute();
	    string insolattr = string.Format("Einstrahlung_{0}", monthName);
	    string tempattr = string.Format("Temperatur_{0}", monthName);

	    Einstrahlungen.Add(i + 1, XmlConvert.ToDouble(p_Reader.GetAttribute(insolattr)));
	    Temperaturen.Add(i + 1, XmlConvert.ToDouble(p_Reader.GetAttribute(tempattr)));
	}

    }

    /// <summary>
    /// Writes a complete Item element; both dictionaries must hold keys 1 to 12, since a missing
    /// month throws KeyNotFoundException.
    /// </summary>
    public void WriteXml(XmlWriter writer)
    {
	CultureInfo ci = new CultureInfo("de-DE");

	writer.WriteStartElement("Item");

	writer.WriteAttributeString("Id", Id);
	writer.WriteAttributeString("GeoLaengengrad", XmlConvert.ToString(Laengengrad));
	writer.WriteAttributeString("GeoBreitengrad", XmlConvert.ToString(Breitengrad));
	writer.WriteAttributeString("HNN", XmlConvert.ToString(HNN));

	writer.WriteAttributeString("Temperaturzone_id", Temperaturzone);
	writer.WriteAttributeString("Truebungszone_id", Truebungszone);
	writer.WriteAttributeString("Zeitzone", Zeitzone);

	for (int i = 0; i < 12; i++)
	{
	    string monthName = ci.DateTimeFormat.GetMonthName(i+1).ReplaceUmlaute();
	    string insolattr = string.Format("Einstrahlung_{0}", monthName);
	    string tempattr = string.Format("Temperatur_{0}", monthName);

	    writer.WriteAttributeString(insolattr, XmlConvert.ToString(Einstrahlungen[i + 1]));
	    writer.WriteAttributeString(tempattr, XmlConvert.ToString(Temperaturen[i + 1]));
	}

	writer.WriteEndElement();
    }
    #endregion
}

}
