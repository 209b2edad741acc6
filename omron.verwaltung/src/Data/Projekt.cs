/*
 * Holds one project's parts (project data, a list of Wechselrichter, a generator, a Kombination
 * and an Ertrag) and converts them to and from XML. WriteXml wraps everything in a "Projekt"
 * element and writes each non-null part as a named child element. ReadXml walks the children of
 * whatever element the reader is on and rebuilds each part, resolving the interface types from a
 * Unity container and handing the reader to that part's own ReadXml. Equality compares the
 * Wechselrichter lists element by element, plus the project data, generator and Kombination.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Threading;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Practices.Unity;
using omron.contracts.data;
using omron.contracts.models;
using Galnelio.Auslegung.Kombination;
using Galnelio.Common.Memory;
using Galnelio.Common.Ressource;


namespace omron.verwaltung.data
{
public class Projekt : IProjekt, IXmlSerializable
{
    #region Member

    private List<IWechselrichterM> m_WechselrichterListe;

    private IProjektdaten m_Projektdaten;

    private IGenerator m_Generator;

    private Galnelio.Auslegung.Kombination.Data m_Kombination;

    private IErtrag m_Ertrag;

    /// <summary>
    /// Static, so it is shared by every Projekt; the three-argument constructor overwrites it.
    /// ReadXml uses it only to resolve the Ertrag, and falls back to Container.UnityContainer when
    /// it was never set.
    /// </summary>
    private static IUnityContainer s_UnityContainer;
    #endregion

    #region Konstruktoren

    /// <summary>
    /// Leaves every field null, including the Wechselrichter list, until ReadXml or the setters
    /// fill them; it also leaves the shared container untouched.
    /// </summary>
    public Projekt()
    {
    }

    /// <summary>
    /// Starts with an empty Wechselrichter list; Kombination and Ertrag stay null, so WriteXml
    /// omits them until they are set.
    /// </summary>
    public Projekt(IProjektdaten p_Projektdaten, IGenerator p_Generator, IUnityContainer p_UnityContainer)
    {
	m_WechselrichterListe = new List<IWechselrichterM>();
	m_Projektdaten = p_Projektdaten;
	m_Generator = p_Generator;

	s_UnityContainer = p_UnityContainer;
    }
    #endregion

    #region Properties

    public IProjektdaten Projektdaten
    {
	get { return m_Projektdaten; }
	set { m_Projektdaten = value; }
    }

    public List<IWechselrichterM> Wechselrichter
    {
	get { return m_WechselrichterListe; }
	set { m_WechselrichterListe = value; }
    }

    public IGenerator Generator 
    {
	get { return m_Generator; }
	set { m_Generator = value; }
    }

    public Galnelio.Auslegung.Kombination.Data Kombination
    {
	get { return m_Kombination; }
	set { m_Kombination = value; }
    }

    public IErtrag Ertrag
    {
	get { return m_Ertrag; }
	set { m_Ertrag = value; }
    }
    
    #endregion

    #region IXmlSerializable

    /// <summary>
    /// Returns null, as IXmlSerializable expects of implementers that supply no schema.
    /// </summary>
    public System.Xml.Schema.XmlSchema GetSchema()
    {
	return null;
    }

    /// <summary>
    /// Accepts any element name for the wrapper and reads until that element's end tag. Each part's
    /// ReadXml must move the reader past its own element, or the loop sees the same node again.
    /// Unknown nodes are stepped over one Read at a time, and parts absent from the XML keep their
    /// previous values.
    /// </summary>
    public void ReadXml(XmlReader p_Reader)
    {
	p_Reader.MoveToContent();
	var elementName = p_Reader.LocalName;
	p_Reader.ReadStartElement(elementName);

	while (!(p_Reader.LocalName == elementName && p_Reader.NodeType == XmlNodeType.EndElement))
	{
	    // On a non-element node, advance once; stop at the end of input so a truncated document
	    // ends the loop.
	    if (p_Reader.NodeType != XmlNodeType.Element && !p_Reader.Read())
	    {
		break;
	    }

	    if (p_Reader.NodeType == XmlNodeType.Element)
	    {
		switch (p_Reader.LocalName)
		{
		    case "Projektdaten":
			Projektdaten = Container.UnityContainer.Resolve<IProjektdaten>();
			((IXmlSerializable)Projektdaten).ReadXml(p_Reader);
			break;
		    case "WechselrichterListe":
			m_WechselrichterListe = new List<IWechselrichterM>();

			// An empty <WechselrichterListe/> is consumed whole and leaves the freshly created
			// list empty.
			if (p_Reader.IsEmptyElement)
			{
			    p_Reader.ReadElementString();
			    break;
			}
			if (p_Reader.LocalName == "WechselrichterListe")
			{
			    p_Reader.Read();
			}
			// Reads each child element as one Wechselrichter whatever its name. This matches
			// WriteXml, where XmlSerializer by default names each element after the runtime type.
			// The loop leaves the reader on the list's end tag for the outer loop to step past.
			while (p_Reader.LocalName != "WechselrichterListe" || p_Reader.NodeType != XmlNodeType.EndElement)
			{
			    if (p_Reader.NodeType != XmlNodeType.Element)
			    {
				if (!p_Reader.Read())
				    break;
				continue;
			    }
			    var l_Wechselrichter = Container.UnityContainer.Resolve<IWechselrichterM>();
			    ((IXmlSerializable)l_Wechselrichter).ReadXml(p_Reader);
			    m_WechselrichterListe.Add(l_Wechselrichter);
			}
			break;
		    case "Generator":
			Generator = Container.UnityContainer.Resolve<IGenerator>();
			((IXmlSerializable)Generator).ReadXml(p_Reader);
			break;
		    case "Kombination":
			Kombination = new Galnelio.Auslegung.Kombination.Data();
			Kombination.ReadXml(p_Reader);
			break;
		    case "Ertrag":
			// Ertrag alone prefers the container handed to the constructor.
			Ertrag = (s_UnityContainer ?? Container.UnityContainer).Resolve<IErtrag>();
			((IXmlSerializable)Ertrag).ReadXml(p_Reader);
			break;

		    default:
			p_Reader.Read();
			break;
		}
	    }
	}
    }

    /// <summary>
    /// Writes the Projekt element itself, so the caller must not have opened it. Each part's
    /// WriteXml writes only its content inside the wrapper written here, except the Wechselrichter,
    /// which XmlSerializer writes with their own root elements.
    /// </summary>
    public void WriteXml(XmlWriter p_Writer)
    {
	p_Writer.WriteStartElement("Projekt");

	if (Projektdaten != null)
	{
	    p_Writer.WriteStartElement("Projektdaten");
	    ((IXmlSerializable)Projektdaten).WriteXml(p_Writer);
	    p_Writer.WriteEndElement();
	}
	if (Wechselrichter != null)
	{
	    p_Writer.WriteStartElement("WechselrichterListe");
	    foreach (var l_Wechselrichter in Wechselrichter)
	    {
		// Uses the runtime type, so each concrete Wechselrichter class is serialized with its own
		// members and not just those of the interface.
		var serializer = new XmlSerializer(l_Wechselrichter.GetType());
		serializer.Serialize(p_Writer, l_Wechselrichter);
	    }
	    p_Writer.WriteEndElement();
	}

	if (Generator != null)
	{
	    p_Writer.WriteStartElement("Generator");
	    ((IXmlSerializable)Generator).WriteXml(p_Writer);
	    p_Writer.WriteEndElement();
	}

	if (Kombination != null)
	{
	    p_Writer.WriteStartElement("Kombination");
	    Kombination.WriteXml(p_Writer);
	    p_Writer.WriteEndElement();
	}

	if (Ertrag != null)
	{
	    p_Writer.WriteStartElement("Ertrag");
	    ((IXmlSerializable)Ertrag).WriteXml(p_Writer);
	    p_Writer.WriteEndElement();
	}

	p_Writer.WriteEndElement();
    }

    #endregion


    /// <summary>
    /// Lists are compared only when both are non-null; if either is null the list check is skipped
    /// and the other parts decide. Elements are compared in order with object.Equals, so the same
    /// Wechselrichter in a different order makes the projects unequal. Ertrag takes no part in the
    /// result.
    /// </summary>
    public bool Equals(Projekt p_Other)
    {
	if (ReferenceEquals(null, p_Other)) return false;
	if (ReferenceEquals(this, p_Other)) return true;

	if (p_Other.Wechselrichter != null && m_WechselrichterListe != null)
	{
	    if (p_Other.Wechselrichter.Count != m_WechselrichterListe.Count)
	    {
		return false;
	    }

	    for (int i = 0; i < Wechselrichter.Count; i++)
	    {
		if (!Equals(p_Other.Wechselrichter[i], m_WechselrichterListe[i]))
		{
		    return false;
		}
	    }
	}
	return Equals(p_Other.m_Projektdaten, m_Projektdaten) && Equals(p_Other.m_Generator, m_Generator) && Equals(p_Other.m_Kombination, m_Kombination);
    }

    public override bool Equals(object p_Obj)
    {
	if (ReferenceEquals(null, p_Obj)) return false;
	if (ReferenceEquals(this, p_Obj)) return true;
	// Requires exactly Projekt as the runtime type, so a subclass instance never equals a Projekt
	// here.
	if (p_Obj.GetType() != typeof(Projekt)) return false;
	return Equals((Projekt)p_Obj);
    }
}
}
