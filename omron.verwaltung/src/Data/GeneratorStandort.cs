/*
 * Holds the design parameters of a generator site and converts them to and from XML by hand. These
 * cover module temperatures, phase unbalance, cos phi, power-ratio bounds, irradiation adjustment
 * and a category filter flag. WriteXml emits one child element per value without a wrapper, so the
 * caller supplies the enclosing element; ReadXml consumes that enclosing element itself. ReadXml
 * matches children by name in any order and leaves any field whose element is absent at its
 * current value. Numbers are written in culture-independent form so they read back the same under
 * any current culture. Equals compares values one by one with near-exact checks for doubles.
 */
using System;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using omron.contracts.data;
using omron.contracts.enums;

namespace omron.verwaltung.data
{
    /// <summary>
    /// Anlagendaten welche Teil des Generatorstandorts sind.
    /// </summary>
    public class GeneratorStandort : IGeneratorStandort, IXmlSerializable
    {
        #region Felder

        #region Standortbezogen

        /// <summary>
        /// Default site id. It is kept when the XML has no StandortId element, because ReadXml only
        /// assigns the fields whose elements it finds.
        /// </summary>
        private string m_StandortId = "141";

        /// <summary>
        /// Stays false unless a PhasenschieflastBeachten element says otherwise.
        /// </summary>
        private bool m_PhasenschieflastBeachten = false;

        #endregion        

        #region Auslegung

        /// <summary>
        /// Nothing in this class keeps the minimum at or below the maximum. Both temperature bounds
        /// are set, serialized and compared independently, and the same holds for the power-ratio
        /// and irradiation bounds below.
        /// </summary>
        private double m_ModultemperaturMin; 
             
        private double m_ModultemperaturMax;


        private double m_PhasenschieflastGlobal; 

        #endregion

        #region Eigenschaften der Anlage

        private double m_CosPhi;

        /// <summary>
        /// Serialized by its enum name. When reading, a name that cannot be parsed yields the
        /// enum's default value.
        /// </summary>
        private CosPhiArt m_CosPhiArt;

        #endregion

        #region Leistungsverhältnis

        private double m_LeistungsverhaeltnisMin;

        private double m_LeistungsverhaeltnisMax;
        #endregion

        #region Kategoriefilter

        /// <summary>
        /// Defaults to true, unlike the other flag, and keeps that value when its element is
        /// missing from the XML.
        /// </summary>
        private bool m_DenmarkKp100LOnly = true;

        #endregion

        #region Einstrahlung

        private double m_EinstrahlungsAnpassungMin;

        private double m_EinstrahlungsAnpassungMax;

        /// <summary>
        /// The three irradiation values are written through XmlConvert rather than ToString, which
        /// also gives culture-independent text.
        /// </summary>
        private double m_EinstrahlungsAnpassung;

        #endregion        

        #endregion

        #region Constructors

        /// <summary>
        /// Standardkonstruktor.
        /// </summary>
        public GeneratorStandort() 
        {
        }
        #endregion

        #region Properties

        #region Standortbezogen
        /// <summary>
        /// Ruft die Standort-ID ab.
        /// </summary>
        public string StandortId
        {
            get { return m_StandortId; }
            // An empty StandortId element in the XML sets this to the empty string, not null.
            set { m_StandortId = value; }
        }

        /// <summary>
        /// Ruft ab, ob die Phasenschieflast zur Auslegung berücksichtigt werden soll.
        /// </summary>
        public bool PhasenschieflastBeachten
        {
            get { return m_PhasenschieflastBeachten; }
            set { m_PhasenschieflastBeachten = value; }
        }

        #endregion

        #region Modultemperatur

        /// <summary>
        /// Ruft die minimale Zelltemperatur der PV-Module ab.
        /// </summary>
        public double ModultemperaturMin
        {
            get { return m_ModultemperaturMin; }
            set { m_ModultemperaturMin = value; }
        }

        /// <summary>
        /// Ruft die maximale Zelltemperatur der PV-Module ab.
        /// </summary>
        public double ModultemperaturMax
        {
            get { return m_ModultemperaturMax; }
            set { m_ModultemperaturMax = value; }
        }
        #endregion

        /// <summary>
        /// Ruft den globalen Phasenschieflastanteil ab
        /// </summary>
        public double PhasenschieflastGlobal
        {
            get { return m_PhasenschieflastGlobal; }
            set { m_PhasenschieflastGlobal = value; }
        }

        /// <summary>
        /// Ruft den Cos Phi welcher für die Inverter verwendet werden soll ab.
        /// </summary>
        public double CosPhi
        {
            get { return m_CosPhi; }
            set { m_CosPhi = value; }
        }

        /// <summary>
        /// Ruft die Art des Cos Phi ab.
        /// </summary>
        public CosPhiArt CosPhiArt
        {
            get { return m_CosPhiArt; }
            set { m_CosPhiArt = value; }
        }

        /// <summary>
        /// Ruft das minimal zulässige Leistungsverhältnis ab.
        /// </summary>
        public double LeistungsverhaeltnisMin 
        {
            get { return m_LeistungsverhaeltnisMin; }
            set { m_LeistungsverhaeltnisMin = value; }
        }

        /// <summary>
        /// Ruft das maximal zulässige Leistungsverhältnis ab.
        /// </summary>
        public double LeistungsverhaeltnisMax 
        {
            get { return m_LeistungsverhaeltnisMax; }
            set { m_LeistungsverhaeltnisMax = value; }
        }

        /// <summary>
        /// Gibt an, ob DK nur KP100L darstellt.
        /// </summary>
        public bool DenmarkKp100LOnly
        {

            get { return m_DenmarkKp100LOnly; }
            set { m_DenmarkKp100LOnly = value; }
        }

        /// <summary>
        /// Ruft das Minimale Ändungsverhältnis für die Einstrahlung ab.
        /// </summary>
        public double EinstrahlungsAnpassungMin
        {
            get { return m_EinstrahlungsAnpassungMin; }
            set { m_EinstrahlungsAnpassungMin = value; }
        }

        /// <summary>
        /// Ruft das Maximale Ändungsverhältnis für die Einstrahlung ab.
        /// </summary>
        public double EinstrahlungsAnpassungMax
        {
            get { return m_EinstrahlungsAnpassungMax; }
            set { m_EinstrahlungsAnpassungMax = value; }
        }

        /// <summary>
        /// Ruft das Ändungsverhältnis für die Einstrahlung ab.
        /// </summary>
        public double EinstrahlungsAnpassung
        {
            get { return m_EinstrahlungsAnpassung; }
            set { m_EinstrahlungsAnpassung = value; }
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
        ///Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Deserialisiert das Objekt.
        /// </summary>
        /// <param name="p_Reader">Zu verwendnder Reader</param>  
        /// <exception cref="System.FormatException">Ein interner Fehler bei der Deserialisierung.</exception>
        public void ReadXml(XmlReader p_Reader)
        {
            // A self-closing element has no children and no end tag. Consuming it here leaves
            // every field at its current value.
            if (p_Reader.IsEmptyElement)
            {
                p_Reader.ReadElementString();
                return;
            }

            // The caller's element name is remembered so the loop can stop at its own end tag.
            string element = p_Reader.LocalName;

            p_Reader.ReadStartElement(element);

            while (p_Reader.LocalName != element || p_Reader.NodeType != XmlNodeType.EndElement)
            {
                // Whitespace and other non-element nodes are stepped over. If the stream ends
                // first, the method returns without consuming an end tag.
                if (p_Reader.NodeType != XmlNodeType.Element)
                {
                    if (!p_Reader.Read())
                    {
                        return;
                    }
                }

                if (p_Reader.NodeType == XmlNodeType.Element)
                {
                    switch (p_Reader.LocalName)
                    {
                        case "StandortId":
                            // Each ReadElementContentAs call reads the text and moves past the end
                            // tag, so the loop then stands on the next sibling without an extra
                            // Read.
                            StandortId = p_Reader.ReadElementContentAsString();
                            break;

                        case "PhasenschieflastBeachten":
                            // The text must be an XML boolean such as "true", "false", "1" or "0";
                            // any other text makes the read fail.
                            PhasenschieflastBeachten = p_Reader.ReadElementContentAsBoolean();
                            break;

                        case "ModultemperaturMin":
                            // Doubles are parsed in XML number format, independent of the current
                            // culture. For example, "-40.5" reads as -40.5, while the comma form
                            // "-40,5" is rejected.
                            ModultemperaturMin = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "ModultemperaturMax":
                            ModultemperaturMax = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "PhasenschieflastGlobal":
                            PhasenschieflastGlobal = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "CosPhi":
                            CosPhi = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "CosPhiArt":
                            CosPhiArt chosPhi;
                            // The TryParse result is ignored. For a name it cannot match, TryParse
                            // sets chosPhi to the enum's default value, which is then stored.
                            // Matching is case-sensitive.
                            Enum.TryParse<CosPhiArt>(p_Reader.ReadElementContentAsString(), out chosPhi); 

                            CosPhiArt = chosPhi;
                            break;

                        case "LeistungsverhaeltnisMin":
                            LeistungsverhaeltnisMin = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "LeistungsverhaeltnisMax":
                            LeistungsverhaeltnisMax = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "EinstrahlungsAnpassungMin":
                            EinstrahlungsAnpassungMin = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "EinstrahlungsAnpassungMax":
                            EinstrahlungsAnpassungMax = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "EinstrahlungsAnpassung":
                            EinstrahlungsAnpassung = p_Reader.ReadElementContentAsDouble();
                            break;

                        case "DenmarkKp100LOnly":
                            DenmarkKp100LOnly = p_Reader.ReadElementContentAsBoolean();
                            break;

                        default:
                            // Unknown elements are skipped together with their subtree, so extra
                            // data in a file does not stop the read.
                            p_Reader.Skip();
                            break;
                    }
                }
            }

            // Consumes the wrapper's end tag, leaving the reader after this object.
            p_Reader.ReadEndElement();


        }

        /// <summary>
        /// Diese Klasse wird implizit vom XMLSerializer verwendet.
        /// Serialisiert das Objekt.
        /// </summary>
        /// <param name="p_Writer">Zu verwendnder Writer</param>        
        public void WriteXml(XmlWriter p_Writer)
        {
            // Elements are written in a fixed order, but ReadXml matches them by name, so their
            // order does not matter when reading.
            p_Writer.WriteElementString("StandortId", StandortId);

            // XmlConvert writes lower-case "true" or "false", which ReadElementContentAsBoolean
            // accepts.
            p_Writer.WriteElementString("PhasenschieflastBeachten", XmlConvert.ToString(PhasenschieflastBeachten));

            // The invariant culture keeps a decimal point under any current culture. For example,
            // 25.5 is written as "25.5", not "25,5", so ReadElementContentAsDouble can parse it
            // back.
            p_Writer.WriteElementString("ModultemperaturMin", ModultemperaturMin.ToString(System.Globalization.CultureInfo.InvariantCulture));

            p_Writer.WriteElementString("ModultemperaturMax", ModultemperaturMax.ToString(System.Globalization.CultureInfo.InvariantCulture));

            p_Writer.WriteElementString("PhasenschieflastGlobal", PhasenschieflastGlobal.ToString(System.Globalization.CultureInfo.InvariantCulture));

            p_Writer.WriteElementString("CosPhi", CosPhi.ToString(System.Globalization.CultureInfo.InvariantCulture));

            // Written as the enum's name, which Enum.TryParse in ReadXml maps back to the same
            // value.
            p_Writer.WriteElementString("CosPhiArt", CosPhiArt.ToString());

            p_Writer.WriteElementString("LeistungsverhaeltnisMin", LeistungsverhaeltnisMin.ToString(System.Globalization.CultureInfo.InvariantCulture));

            p_Writer.WriteElementString("LeistungsverhaeltnisMax", LeistungsverhaeltnisMax.ToString(System.Globalization.CultureInfo.InvariantCulture));

            p_Writer.WriteElementString("EinstrahlungsAnpassungMin", XmlConvert.ToString(EinstrahlungsAnpassungMin));

            p_Writer.WriteElementString("EinstrahlungsAnpassungMax", XmlConvert.ToString(EinstrahlungsAnpassungMax));

            p_Writer.WriteElementString("EinstrahlungsAnpassung", XmlConvert.ToString(EinstrahlungsAnpassung));

            // The filter flag is written last; its position does not matter on reading.
            p_Writer.WriteElementString("DenmarkKp100LOnly", XmlConvert.ToString(DenmarkKp100LOnly));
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
            // Null, or an object of any other type, gives a failed cast and therefore false.
            GeneratorStandort standortObj = obj as GeneratorStandort;

            if (standortObj == null)
            {
                return false;
            }

            // double.Epsilon is the smallest positive double, so in effect this is an exact
            // comparison. For example, 0.1 + 0.2 and 0.3 differ by about 5.6e-17 and count as
            // unequal.
            if (Math.Abs(CosPhi - standortObj.CosPhi) > double.Epsilon)
            {
                return false;
            }

            // Enum members are compared by their underlying value.
            if (!CosPhiArt.Equals(standortObj.CosPhiArt))
            {
                return false;
            }

            if (Math.Abs(LeistungsverhaeltnisMax - standortObj.LeistungsverhaeltnisMax) > double.Epsilon)
            {
                return false;
            }

            if (Math.Abs(LeistungsverhaeltnisMin - standortObj.LeistungsverhaeltnisMin) > double.Epsilon)
            {
                return false;
            }

            if (Math.Abs(ModultemperaturMax - standortObj.ModultemperaturMax) > double.Epsilon)
            {
                return false;
            }

            if (Math.Abs(ModultemperaturMin - standortObj.ModultemperaturMin) > double.Epsilon)
            {
                return false;
            }

            // The boolean flag is compared directly, with no tolerance involved.
            if (PhasenschieflastBeachten != standortObj.PhasenschieflastBeachten)
            {
                return false;
            }

            if (Math.Abs(PhasenschieflastGlobal - standortObj.PhasenschieflastGlobal) > double.Epsilon)
            {
                return false;
            }

            // The static String.Equals compares ordinally and treats two null ids as equal without
            // throwing.
            if (!String.Equals(StandortId, standortObj.StandortId))
            {
                return false;
            }

            // Reached only when every compared value matches. The three irradiation values and
            // DenmarkKp100LOnly are not compared, so instances that differ only there count as
            // equal.
            return true;
        }
        #endregion
    }
}
