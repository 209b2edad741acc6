/*
 * Holds a category id filter and writes it as a single KategorieId element; reading and schema
 * requests throw NotSupportedException, so it is write-only.
 */
using System;

using System.Xml.Serialization;

using omron.contracts.data;
using System.Xml;
using Galnelio.Common.Ressource;

namespace omron.verwaltung.data
{
    public class StandortFilter : IStandortFilter, IXmlSerializable 
    {
	#region Properties

	public string KategorieId { get; set; }
	#endregion

	public StandortFilter()
	{
	    KategorieId = String.Empty;
	}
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
	    p_Writer.WriteElementString("KategorieId", KategorieId);
	}
	#endregion
    }
}
