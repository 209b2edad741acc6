using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using omron.contracts.data;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Jahresertrag der Anlage (kWh), Performance Ratio (Anteil) und der Ertrag je Verschaltung.
    /// Wird mit dem Projekt gespeichert: WriteXml schreibt den Inhalt des Elements "Ertrag", das das
    /// Projekt öffnet; ReadXml steht auf diesem Element und liest es ganz.
    /// </summary>
    public class Ertrag : IErtrag
    {
        /// <summary>
        /// Einspeisevergütung in Euro je kWh (Dachanlage bis 10 kWp in Deutschland).
        /// </summary>
        public const double C_EINSPEISEVERGUETUNG_EURO_PRO_KWH = 0.1231;

        /// <summary>
        /// Vermiedene CO2-Emission in kg je eingespeister kWh (deutscher Strommix).
        /// </summary>
        public const double C_CO2_KG_PRO_KWH = 0.6;

        public Ertrag()
        {
            VerschaltungsErtraege = new List<IVerschaltungsErtrag>();
        }

        public double Gesamtertrag { get; set; }

        /// <summary>
        /// Umsatz eines Jahres in Euro: Gesamtertrag mal Einspeisevergütung.
        /// </summary>
        public double Gesamtumsatz
        {
            get { return Gesamtertrag * C_EINSPEISEVERGUETUNG_EURO_PRO_KWH; }
        }

        /// <summary>
        /// Vermiedenes CO2 eines Jahres in Tonnen.
        /// </summary>
        public double CO2Vermieden
        {
            get { return Gesamtertrag * C_CO2_KG_PRO_KWH / 1000; }
        }

        public double PerformanceRatio { get; set; }

        public List<IVerschaltungsErtrag> VerschaltungsErtraege { get; set; }

        public XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader p_Reader)
        {
            VerschaltungsErtraege = new List<IVerschaltungsErtrag>();
            p_Reader.MoveToContent();
            bool l_Leer = p_Reader.IsEmptyElement;
            p_Reader.ReadStartElement();
            if (l_Leer)
            {
                return;
            }
            p_Reader.MoveToContent();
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
                        case "Gesamtertrag":
                            Gesamtertrag = XmlConvert.ToDouble(p_Reader.ReadElementContentAsString());
                            break;
                        case "PerformanceRatio":
                            PerformanceRatio = XmlConvert.ToDouble(p_Reader.ReadElementContentAsString());
                            break;
                        case "VerschaltungsErtrag":
                            var l_VerschaltungsErtrag = new VerschaltungsErtrag();
                            l_VerschaltungsErtrag.ReadXml(p_Reader);
                            VerschaltungsErtraege.Add(l_VerschaltungsErtrag);
                            break;
                        default:
                            p_Reader.Skip();
                            break;
                    }
                }
                p_Reader.MoveToContent();
            }
            p_Reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter p_Writer)
        {
            p_Writer.WriteElementString("Gesamtertrag", XmlConvert.ToString(Gesamtertrag));
            p_Writer.WriteElementString("PerformanceRatio", XmlConvert.ToString(PerformanceRatio));
            foreach (var l_VerschaltungsErtrag in VerschaltungsErtraege ?? Enumerable.Empty<IVerschaltungsErtrag>())
            {
                p_Writer.WriteStartElement("VerschaltungsErtrag");
                l_VerschaltungsErtrag.WriteXml(p_Writer);
                p_Writer.WriteEndElement();
            }
        }
    }
}
