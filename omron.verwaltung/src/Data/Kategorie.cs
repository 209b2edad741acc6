using System;
using System.Collections.Generic;
using System.Linq;
using omron.contracts.data;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Xml;
using System.Globalization;

namespace omron.verwaltung.data
{
    /// <summary>
    /// Kategorie der Module
    /// </summary>    
    [Serializable]
    public class Kategorie : IKategorie, IXmlSerializable
    {
        /// <summary>
        /// Gibt die Id der Kategorie an.
        /// </summary>
        public string Id{get; set;}

        /// <summary>
        /// Gibt die ParentId der Kategorie an.
        /// </summary>
        public string ParentId { get; set; }

        /// <summary>
        /// Namen der Kategorie in unterschiedlichen Sprachen
        /// </summary>
        public IDictionary<string, string> Names { get; set; }    

        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public Kategorie()
        {
            // These start as empty strings rather than null, so WriteXml always has an Id value
            // and omits ParentId unless it is set.
            Id = string.Empty;
            ParentId = string.Empty;
            Names = new Dictionary<string, string>();
        }
        #region IXmlSerializable

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Setzt das übergebene Schema. Um vom XMLSerializer verwendet zu werden, muss diese Methode immer NULL zurückgeben.
        /// </summary>
        /// <returns>Immer NULL.</returns>
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Deserialisiert das Objekt.
        /// </summary>
        /// <param name="reader">Reader</param>
        /// <exception cref="System.FormatException">Ein interner Fehler bei der Deserialisierung.</exception>
        public void ReadXml(XmlReader reader)
        {
            while (reader.MoveToNextAttribute())
            {
                switch (reader.Name)
                {
                    case "Id":
                        Id = reader.Value;
                        break;
                    case "ParentId":
                        ParentId = reader.Value;
                        break;
                    default:
                        // An unknown attribute is kept as a name only if it equals the IETF tag of
                        // a known culture, e.g. de-DE is kept and Farbe is dropped.
                        CultureInfo[] ci = CultureInfo.GetCultures(CultureTypes.AllCultures);
                        if (ci.Count(ci2 => ci2.IetfLanguageTag.Equals(reader.Name)) > 0)
                        {
                            // Names is not cleared first, so reading a tag the instance already
                            // holds makes Dictionary.Add throw ArgumentException.
                            Names.Add(reader.Name, reader.Value);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Serialisiert das Objekt in das übergebene Schema.
        /// </summary>
        /// <param name="writer">Writer</param>
        public void WriteXml(XmlWriter writer)
        {
            // Unlike the other types here, this WriteXml writes its own Kategorie element, not
            // only its content.
            writer.WriteStartElement("Kategorie");

            writer.WriteAttributeString("Id", Id);

            // An empty ParentId is omitted, and reading such an element leaves ParentId at
            // string.Empty.
            if (!string.IsNullOrEmpty(ParentId))
            {
                writer.WriteAttributeString("ParentId", ParentId);
            }

            foreach (KeyValuePair<string, string> kvp in Names)
            {
                // Each language tag becomes an attribute name, so keys must be valid XML names.
                writer.WriteAttributeString(kvp.Key, kvp.Value);
            }

            writer.WriteEndElement();
        }

        #endregion

    }
}
