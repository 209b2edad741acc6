/*
 * Holds the technical data of one PV module as plain settable properties and converts them to and
 * from XML through IXmlSerializable. WriteXml emits one child element per value in a fixed order,
 * with numbers as invariant-culture text, and leaves the surrounding wrapper element to the
 * caller. ReadXml takes the wrapper's start tag, matches children by local name in any order,
 * skips unknown ones and then consumes the end tag. Values missing from the XML keep whatever the
 * object already held. The Modul property takes no part in either direction.
 */
using System;
using omron.contracts.data;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.Schema;
using System.Globalization;

namespace omron.generator.models
{
    /// <summary>
    /// Klasse für die Repräsentation eines PV-Modul-Datenmodells. Serialisierbar.
    /// </summary>
    public class PvModulM : omron.contracts.models.IPvModulM, System.Xml.Serialization.IXmlSerializable
    {
        #region Konstruktoren

        /// <summary>
        /// Standardkonstruktor
        /// </summary>
        public PvModulM()
        {
        }
        #endregion

        #region Eigenschaften

        /// <summary>
        /// PV-Modul-Datenmodell
        /// </summary>
        public IPvModul Modul
        {
            // Not written by WriteXml and not read by ReadXml, so it does not survive a round trip
            // through XML and has to be set separately.
            get;
            set;
        }
        /// <summary>
        /// Artikelnummer
        /// </summary>
        public string ArtNr
        {
            get;
            set;
        }
        /// <summary>
        /// Hersteller
        /// </summary>
        public string Hersteller
        {
            get;
            set;
        }
        /// <summary>
        /// Name
        /// </summary>
        public string Name
        {
            get;
            set;
        }
        /// <summary>
        /// MPP-Leistung [W]
        /// </summary>
        public double MppLeistungW
        {
            // Values are kept exactly as given; no property checks range or consistency, so zero,
            // negative or NaN values pass through to serialization unchanged.
            get;
            set;
        }
        /// <summary>
        /// MPP-Spannung unter STC [V]
        /// </summary>
        public double MppSpannungStcV
        {
            get;
            set;
        }
        /// <summary>
        /// MPP-Strom unter STC [A]
        /// </summary>
        public double MppStromStcA
        {
            get;
            set;
        }
        /// <summary>
        /// DC-Nennleistung für I_MMP,STC> [W]
        /// </summary>
        public double DcNennleistungW
        {
            get;
            set;
        }
        /// <summary>
        /// Wirkungsgrad [%]
        /// </summary>
        public double Wirkungsgrad
        {
            get;
            set;
        }
        /// <summary>
        /// Kurzschlussstrom unter STC [A]
        /// </summary>
        public double KurzschlussstromStcA
        {
            get;
            set;
        }
        /// <summary>
        /// Leerlaufspannung unter STC [V]
        /// </summary>
        public double LeerlaufspannungStcV
        {
            get;
            set;
        }
        /// <summary>
        /// Zelltyp
        /// </summary>
        public string Zelltyp
        {
            get;
            set;
        }
        /// <summary>
        /// Modultechnologie
        /// </summary>
        public string Modultechnologie
        {
            get;
            set;
        }
        /// <summary>
        /// Modulhöhe [m]
        /// </summary>
        public double Hoehe
        {
            get;
            set;
        }
        /// <summary>
        /// Modulbreite [m]
        /// </summary>
        public double Breite
        {
            get;
            set;
        }
        /// <summary>
        /// Modultiefe [m]
        /// </summary>
        public double Tiefe
        {
            get;
            set;
        }
        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung [mV/K]
        /// </summary>
        public double TkLeerlaufspannungMvProK
        {
            // Stored in millivolts per kelvin, while the voltages above are in volts: a value of
            // -150 here equals -0.15 V/K, so a factor of 1000 is needed when combining them.
            get;
            set;
        }
        /// <summary>
        /// Temperaturkoeffizient des Kurzschlussstroms [mA/K]
        /// </summary>
        public double TkKurzschlussstromMaProK
        {
            get;
            set;
        }
        /// <summary>
        /// MPP-Spannung unter STC nach LID-Fehlerfreiheit [V]
        /// </summary>
        public double MppSpannungStcInitialV
        {
            // The Initial group mirrors the STC voltages, currents and temperature coefficients
            // above with the same units, each under its own XML element.
            get;
            set;
        }
        /// <summary>
        /// MPP-Strom unter STC nach LID-Fehlerfreiheit [A]
        /// </summary>
        public double MppStromStcInitialA
        {
            get;
            set;
        }
        /// <summary>
        /// Leerlaufspannung unter STC nach LID-Fehlerfreiheit [V]
        /// </summary>
        public double LeerlaufspannungInititalV
        {
            get;
            set;
        }
        /// <summary>
        /// Kurzschlussstrom unter STC nach LID-Fehlerfreiheit [A]
        /// </summary>
        public double KurzschlussstromStcInitialA
        {
            get;
            set;
        }
        /// <summary>
        /// Temperaturkoeffizient der Leerlaufspannung nach LID-Fehlerfreiheit [mV/K]
        /// </summary>
        public double TkLeerlaufspannungInitialMvProK
        {
            get;
            set;
        }
        /// <summary>
        /// Temperaturkoeffizient des Kurzschlussstroms nach LID-Fehlerfreiheit [mA/K]
        /// </summary>
        public double TkKurzschlussstromInitialMaProK
        {
            get;
            set;
        }
        /// <summary>
        /// Maximale Systemspannung [V]
        /// </summary>
        public double MaxSystemspannungV
        {
            get;
            set;
        }
        #endregion

        #region IXmlSerializable-Implementierung
        /// <summary>
        /// Getter für notwendige Schema() Funktion
        /// </summary>
        /// <returns>null</returns>
        public XmlSchema GetSchema()
        {
            // Returning null is what the IXmlSerializable contract expects; the element layout is
            // defined only by ReadXml and WriteXml.
            return null;
        }

        /// <summary>
        /// Reader für die XML-Serialisierung
        /// </summary>
        /// <param name="p_Reader"></param>
        public void ReadXml(XmlReader p_Reader)
        {
            // A self-closing wrapper such as <PvModul /> has no children: ReadElementString
            // consumes it and every property keeps its current value, which for a new object means
            // null strings and 0.0 numbers.
            if (p_Reader.IsEmptyElement)
            {
                p_Reader.ReadElementString();
                return;
            }

            // Remembered so the loop below can recognise the wrapper's end tag by name and node
            // type.
            String p_Enclosure = p_Reader.LocalName;

            p_Reader.ReadStartElement(p_Enclosure);

            // The loop runs until the wrapper's end tag, which is then consumed.
            while (p_Reader.LocalName != p_Enclosure || p_Reader.NodeType != XmlNodeType.EndElement)
            {
                // Whitespace, comments and other non-element nodes are stepped over one Read at a
                // time; if the input ends first, the method returns without reaching the end tag.
                if (p_Reader.NodeType != XmlNodeType.Element) { if (!p_Reader.Read())
                                                                    return; }
                // Checked again because the Read above may land on another non-element node or on
                // the wrapper's end tag, which the while condition then catches.
                if (p_Reader.NodeType == XmlNodeType.Element)
                {
                    // Names are matched case-sensitively and in any order, and if an element
                    // occurs twice the later value wins. Each ReadElementContentAs call moves the
                    // reader past the element's end tag, so no extra Read is needed after a case.
                    switch (p_Reader.LocalName)
                    {
                        case "ArtNr":
                            // An empty element yields an empty string, not null, so a string that
                            // was null before WriteXml comes back as "".
                            this.ArtNr = p_Reader.ReadElementContentAsString();
                            break;
                        case "Hersteller":
                            this.Hersteller = p_Reader.ReadElementContentAsString();
                            break;
                        case "Name":
                            this.Name = p_Reader.ReadElementContentAsString();
                            break;
                        case "MppLeistungW":
                            // Parsing follows the culture-independent xs:double format, which
                            // matches WriteXml's invariant output; text such as "255,5" is not
                            // accepted and makes the call throw.
                            this.MppLeistungW = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "MppSpannungStcV":
                            this.MppSpannungStcV = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "MppStromStcA":
                            this.MppStromStcA = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "DcNennleistungW":
                            this.DcNennleistungW = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "Wirkungsgrad":
                            this.Wirkungsgrad = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "KurzschlussstromStcA":
                            this.KurzschlussstromStcA = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "LeerlaufspannungStcV":
                            this.LeerlaufspannungStcV = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "Zelltyp":
                            this.Zelltyp = p_Reader.ReadElementContentAsString();
                            break;
                        case "Modultechnologie":
                            this.Modultechnologie = p_Reader.ReadElementContentAsString();
                            break;
                        case "Hoehe":
                            this.Hoehe = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "Breite":
                            this.Breite = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "Tiefe":
                            this.Tiefe = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "TkLeerlaufspannungMvProK":
                            this.TkLeerlaufspannungMvProK = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "TkKurzschlussstromMaProK":
                            this.TkKurzschlussstromMaProK = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "MppSpannungStcInitialV":
                            this.MppSpannungStcInitialV = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "MppStromStcInitialA":
                            this.MppStromStcInitialA = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "LeerlaufspannungInititalV":
                            // The case label must match the element name written by WriteXml
                            // letter for letter, or the value falls to the default branch and is
                            // skipped.
                            this.LeerlaufspannungInititalV = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "KurzschlussstromStcInitialA":
                            this.KurzschlussstromStcInitialA = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "TkLeerlaufspannungInitialMvProK" :
                            this.TkLeerlaufspannungInitialMvProK = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "TkKurzschlussstromInitialMaProK":
                            this.TkKurzschlussstromInitialMaProK = p_Reader.ReadElementContentAsDouble();
                            break;
                        case "MaxSystemspannungV":
                            this.MaxSystemspannungV = p_Reader.ReadElementContentAsDouble();
                            break;
                        default:
                            // An unknown element is skipped with its subtree.
                            p_Reader.Skip();
                            break;
                    }
                }
            }
            // Moves past the wrapper's end tag so the caller's reader is positioned on the next
            // sibling.
            p_Reader.ReadEndElement();
        }

        /// <summary>
        /// Writer für die XML-Serialisierung
        /// </summary>
        /// <param name="p_Writer"></param>
        public void WriteXml(XmlWriter p_Writer)
        {
            // No wrapper element is written here; the caller supplies it, and ReadXml expects
            // exactly that wrapper around the children. A null string is written as an empty
            // element.
            p_Writer.WriteElementString("ArtNr", ArtNr);
            p_Writer.WriteElementString("Hersteller", Hersteller);
            p_Writer.WriteElementString("Name", Name);
            // Invariant culture keeps the decimal point: 255.5 is written as "255.5" even under a
            // German culture, where the default ToString would give "255,5", which ReadXml cannot
            // parse.
            p_Writer.WriteElementString("MppLeistungW", MppLeistungW.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("MppSpannungStcV", MppSpannungStcV.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("MppStromStcA", MppStromStcA.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("DcNennleistungW", DcNennleistungW.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("Wirkungsgrad", Wirkungsgrad.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("KurzschlussstromStcA", KurzschlussstromStcA.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("LeerlaufspannungStcV", LeerlaufspannungStcV.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("Zelltyp", Zelltyp);
            p_Writer.WriteElementString("Modultechnologie", Modultechnologie);
            p_Writer.WriteElementString("Hoehe", Hoehe.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("Breite", Breite.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("Tiefe", Tiefe.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("TkLeerlaufspannungMvProK", TkLeerlaufspannungMvProK.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("TkKurzschlussstromMaProK", TkKurzschlussstromMaProK.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("MppSpannungStcInitialV", MppSpannungStcInitialV.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("MppStromStcInitialA", MppStromStcInitialA.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("LeerlaufspannungInititalV", LeerlaufspannungInititalV.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("KurzschlussstromStcInitialA", KurzschlussstromStcInitialA.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("TkLeerlaufspannungInitialMvProK", TkLeerlaufspannungInitialMvProK.ToString(CultureInfo.InvariantCulture));
            p_Writer.WriteElementString("TkKurzschlussstromInitialMaProK", TkKurzschlussstromInitialMaProK.ToString(CultureInfo.InvariantCulture));
            // The element order here is fixed, but ReadXml does not depend on it.
            p_Writer.WriteElementString("MaxSystemspannungV", MaxSystemspannungV.ToString(CultureInfo.InvariantCulture));
        }
        #endregion
    }
}
