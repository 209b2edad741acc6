/*
 * Holds a site description and a set of sub-generators keyed by integer, and moves them to and
 * from XML by hand through IXmlSerializable. ReadXml walks the child elements of the current
 * element. It resolves one IGeneratorStandort and one ITeilgenerator per Value entry from the
 * static Container.UnityContainer and lets each read its own subtree, so Container.InitContainer
 * must have run before any deserialization. WriteXml writes the same two child elements, nesting
 * each sub-generator in a Value element that carries its key. Equals compares the site and then
 * the dictionary entry by entry.
 */
using Microsoft.Practices.Unity;
using omron.contracts;
using omron.contracts.data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace omron.verwaltung.data
{
    /// <summary>
    /// Klasse für Generatordaten.
    /// </summary>
    public class Generator : IGenerator, IXmlSerializable
    {
        private IGeneratorStandort m_GeneratorStandort;
        /// <summary>
        /// Keyed by the integer in each Value element's Key attribute. The parameterless
        /// constructor leaves it null, so it must be assigned before WriteXml or Equals runs;
        /// ReadXml assigns it whenever a TeilGeneratorListe element is present.
        /// </summary>
        private Dictionary<int, ITeilgenerator> m_TeilGeneratorListe;

        #region Constructors

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="Generator"/> Class.
        /// </summary>
        public Generator() 
        {

        }

        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="Generator"/> Class.
        /// </summary>
        /// <param name="p_GeneratorStandort">Die zu verwendenden Eigenschaften für den Standort</param>
        public Generator(IGeneratorStandort p_GeneratorStandort) 
        {
            m_GeneratorStandort = p_GeneratorStandort;
            // Starts empty, so entries can be added at once and WriteXml emits an empty
            // TeilGeneratorListe element.
            m_TeilGeneratorListe = new Dictionary<int, ITeilgenerator>();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Ruft die Standorteigenschaften ab.
        /// </summary>
        public IGeneratorStandort GeneratorStandort
        {
            get { return m_GeneratorStandort; }
            set { m_GeneratorStandort = value; }
        }

        /// <summary>
        /// Ruft die Liste der Teilgeneratoren ab.
        /// </summary>
        public Dictionary<int, ITeilgenerator> TeilGeneratorListe
        {
            get { return m_TeilGeneratorListe; }
            set { m_TeilGeneratorListe = value; }
        }
        #endregion

        #region IXmlSerializable

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Setzt das übergebene Schema. Um vom XMLSerializer verwendet zu werden, muss diese Methode immer NULL zurückgeben.
        /// </summary>        
        /// <returns> Immer NULL.</returns>
        public XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Deserialisiert das Objekt.
        /// </summary>
        /// <param name="p_Reader">Zu verwendnder Reader</param>  
        public void ReadXml(XmlReader p_Reader)
        {
            // A self-closing element has no children and no end tag. ReadElementString consumes
            // it, so the reader stands after it and all current values stay unchanged.
            if (p_Reader.IsEmptyElement)
            {
                p_Reader.ReadElementString();
                return;
            }

            // The wrapper's own name is kept so the loop stops at its matching end tag, whatever
            // name the caller serialized this object under.
            string element = p_Reader.LocalName;

            p_Reader.ReadStartElement(element);

            while (p_Reader.LocalName != element || p_Reader.NodeType != XmlNodeType.EndElement)
            {
                // Whitespace, text and end tags left behind by children are stepped over here. If
                // the stream ends first, the method returns without reading an end tag.
                if (p_Reader.NodeType != XmlNodeType.Element)
                {
                    if (!p_Reader.Read())
                    {
                        return;
                    }
                }

                if (p_Reader.NodeType == XmlNodeType.Element)
                {
                    switch(p_Reader.LocalName)
                    {
                        case "GeneratorStandort":
                            // The resolved instance must implement IXmlSerializable, because the
                            // cast on the next line depends on it. Its ReadXml consumes the whole
                            // GeneratorStandort element, including the end tag.
                            GeneratorStandort = Container.UnityContainer.Resolve<IGeneratorStandort>();
                            ((IXmlSerializable)GeneratorStandort).ReadXml(p_Reader);
                            break;

                        case "TeilGeneratorListe":

                            // Earlier entries are discarded, so an empty TeilGeneratorListe
                            // element yields an empty dictionary rather than null.
                            TeilGeneratorListe = new Dictionary<int, ITeilgenerator>();

                            if(p_Reader.IsEmptyElement)
                            {
                                p_Reader.ReadElementString();
                                break;
                            }

                            p_Reader.ReadStartElement("TeilGeneratorListe");

                            while (p_Reader.LocalName != "TeilGeneratorListe" || p_Reader.NodeType != XmlNodeType.EndElement)
                            {
                                if (p_Reader.NodeType != XmlNodeType.Element)
                                {
                                    if (!p_Reader.Read())
                                    {
                                        break;
                                    }
                                }

                                if (p_Reader.NodeType == XmlNodeType.Element)
                                {
                                    switch (p_Reader.LocalName)
                                    {                                        
                                       case "Value":
                                            ITeilgenerator teilGen = Container.UnityContainer.Resolve<ITeilgenerator>();

                                            // Key -1 is used when the Value element carries no
                                            // attribute.
                                            int i = -1;

                                            if (p_Reader.HasAttributes)
                                            {
                                                // Only the first attribute is read, by position, and
                                                // parsed as an int, so non-numeric text throws. The
                                                // Read that follows moves past the Value start tag,
                                                // so the sub-generator reads from the content that
                                                // WriteXml nested there.
                                                i = int.Parse(p_Reader.GetAttribute(0));
                                                p_Reader.Read();
                                            }

                                            ((IXmlSerializable)teilGen).ReadXml(p_Reader);

                                            // Dictionary.Add throws ArgumentException when two
                                            // Value elements share a key. Every attribute-less
                                            // entry gets -1, so a second such entry also throws.
                                            TeilGeneratorListe.Add(i, teilGen);

                                            break;

                                        default:
                                            // Unknown elements are skipped together with their
                                            // whole subtree.
                                            p_Reader.Skip();
                                            break;
                                    }
                                }
                            }

                            break;

                        default:
                            p_Reader.Skip();
                            break;
                    }
                }
            }

            // Consumes the wrapper's end tag, leaving the reader just after this object for the
            // caller.
            p_Reader.ReadEndElement();
        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Serialisiert das Objekt.
        /// </summary>
        /// <param name="p_Writer">Zu verwendnder Writer</param>        
        public void WriteXml(XmlWriter p_Writer)
        {
            // The GeneratorStandort element is always written, and it stays empty when no site is
            // set. Reading that empty element back keeps the freshly resolved default instance.
            p_Writer.WriteStartElement("GeneratorStandort");

            if (GeneratorStandort != null)
            {
                ((IXmlSerializable)GeneratorStandort).WriteXml(p_Writer);
            }

            p_Writer.WriteEndElement();

            p_Writer.WriteStartElement("TeilGeneratorListe");

            foreach (KeyValuePair<int, ITeilgenerator> kvp in TeilGeneratorListe)
            {
                p_Writer.WriteStartElement("Value");
                // The invariant culture keeps the key in plain digits; for example, key 3 is
                // written as Key="3" and read back by int.Parse in ReadXml.
                p_Writer.WriteAttributeString("Key", kvp.Key.ToString(System.Globalization.CultureInfo.InvariantCulture));

                // A serializer is built per entry for its runtime type, so the derived type's
                // members are written inside the Value element.
                System.Xml.Serialization.XmlSerializer serializer = new XmlSerializer(kvp.Value.GetType());
                serializer.Serialize(p_Writer, kvp.Value);

                p_Writer.WriteEndElement();
            }
            
            p_Writer.WriteEndElement();
        }
        #endregion

        #region Equals/GetHashCode Overrides

        /// <summary>
        /// Bestimmt, ob zwei Objekte gleich sind.
        /// </summary>
        /// <param name="obj">Das gewünschte Vergleichsobjekt.</param>
        /// <returns>True, wenn sie gleich sind, sonst False.</returns>
        public override bool Equals(object obj)
        {
            Generator GeneratorObj = obj as Generator;

            if (GeneratorObj == null)
            {
                return false;
            }

            // This object's GeneratorStandort must not be null here, because its Equals is called
            // on it directly.
            if (!GeneratorStandort.Equals(GeneratorObj.GeneratorStandort))
            {
                return false;
            }

            // Equal counts, plus every key of this dictionary found in the other with an equal
            // value, mean both hold the same pairs regardless of insertion order. For example,
            // {1:A, 2:B} equals {2:B, 1:A}, while {1:A} and {1:A, 2:B} already fail on the count.
            if(TeilGeneratorListe.Count != GeneratorObj.TeilGeneratorListe.Count)
            {
                return false;
            }

            foreach(int key in this.TeilGeneratorListe.Keys)
            {
                if (!GeneratorObj.TeilGeneratorListe.ContainsKey(key))
                {
                    return false;
                }

                if (!TeilGeneratorListe[key].Equals(GeneratorObj.TeilGeneratorListe[key]))
                {
                    return false;
                }
            }            

            return true;
        }
        #endregion
    }
}
