/*
 * Carries the yield of one copy of a connection, together with its position, performance ratio and
 * power, and reads and writes itself as XML child elements through IXmlSerializable. WriteXml
 * emits the four values as elements. ReadXml takes them back by element name in any order and
 * skips unknown ones. XmlConvert keeps the numbers in a culture-independent form, so a file
 * written under one culture reads back the same under another.
 */
using System.Xml;
using System.Xml.Schema;
using omron.contracts.data;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Ertrag (kWh) und Performance Ratio eines Exemplars einer Verschaltung; Index ist die Stelle der
    /// Verschaltung in der Liste der Kombination, ACGesamtleistung ihre PV-Leistung in kW.
    /// </summary>
    public class VerschaltungsErtrag : IVerschaltungsErtrag
    {
        public int Index { get; set; }
        public double Ertrag { get; set; }
        public double PerformanceRatio { get; set; }
        public double ACGesamtleistung { get; set; }

        /// <summary>
        /// Spezifischer Ertrag in kWh je kW; 0 ohne Leistung.
        /// </summary>
        public double SpezErtrag
        {
            // Guards the division: with 0 power the result is 0, not infinity or NaN. Example:
            // 5000 kWh at 5 kW gives 1000.
            get { return ACGesamtleistung != 0 ? Ertrag / ACGesamtleistung : 0; }
        }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader p_Reader)
        {
            p_Reader.MoveToContent();
            // Must be read before ReadStartElement: an empty element has no end tag, so the method
            // has to return before the loop and before ReadEndElement.
            bool l_Leer = p_Reader.IsEmptyElement;
            p_Reader.ReadStartElement();
            if (l_Leer)
            {
                return;
            }
            p_Reader.MoveToContent();
            // Any element missing from the input leaves its property at the value it already had,
            // which is 0 on a new object.
            while (p_Reader.NodeType != XmlNodeType.EndElement && !p_Reader.EOF)
            {
                if (p_Reader.NodeType != XmlNodeType.Element)
                {
                    p_Reader.Read();
                }
                else
                {
                    switch (p_Reader.LocalName)
                    {
                        case "Index":
                            Index = XmlConvert.ToInt32(p_Reader.ReadElementContentAsString());
                            break;
                        case "Ertrag":
                            Ertrag = XmlConvert.ToDouble(p_Reader.ReadElementContentAsString());
                            break;
                        case "PerformanceRatio":
                            PerformanceRatio = XmlConvert.ToDouble(p_Reader.ReadElementContentAsString());
                            break;
                        case "ACGesamtleistung":
                            ACGesamtleistung = XmlConvert.ToDouble(p_Reader.ReadElementContentAsString());
                            break;
                        default:
                            // Skip passes over the whole unknown element, children included, so
                            // reading continues with the next sibling.
                            p_Reader.Skip();
                            break;
                    }
                }
                p_Reader.MoveToContent();
            }
            p_Reader.ReadEndElement();
        }

        /// <summary>
        /// Writes only the four children; the surrounding element is opened and closed by the
        /// caller, as usual for IXmlSerializable.
        /// </summary>
        public void WriteXml(XmlWriter p_Writer)
        {
            p_Writer.WriteElementString("Index", XmlConvert.ToString(Index));
            p_Writer.WriteElementString("Ertrag", XmlConvert.ToString(Ertrag));
            p_Writer.WriteElementString("PerformanceRatio", XmlConvert.ToString(PerformanceRatio));
            p_Writer.WriteElementString("ACGesamtleistung", XmlConvert.ToString(ACGesamtleistung));
        }
    }
}
