/*
 * Holds one inverter's data-sheet values and its selection flag, writes them as XML with one child
 * element per property, reads them back in any order while skipping unknown elements, and compares
 * two objects by value. The IXmlSerializable members write only the child elements; the enclosing
 * element is the caller's. Numbers and booleans go through XmlConvert, so the text does not depend
 * on the current culture. Equals looks at every property, while GetHashCode uses only
 * Artikelnummer.
 */
using System;
using System.Globalization;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using omron.contracts.models;

namespace omron.wechselrichter.models
{
    /// <summary>
    /// Datenmodell eines Wechselrichters der Auswahlliste; wird mit dem Projekt gespeichert (XML, ein
    /// Element je Eigenschaft) und nach Wert verglichen.
    /// </summary>
    public class WechselrichterM : IWechselrichterM
    {
        public Boolean Checked { get; set; }
        public String Name { get; set; }
        public String Artikelnummer { get; set; }
        public Double Nennleistung { get; set; }
        public Double WirkungsgradMax { get; set; }
        public Double Nennspannung { get; set; }
        public Double PvGeneratorLeistungMax { get; set; }
        public Double MppSpannungMin { get; set; }
        public Double StartSpannung { get; set; }
        public Double MppSpannungMax { get; set; }
        public Double LeerlaufspannungMax { get; set; }
        public Double DcStromMax { get; set; }
        public Double Einspeisephasen { get; set; }
        public Double WirkungsgradEurop { get; set; }
        public int Schutzart { get; set; }
        public Boolean GalvanischeTrennung { get; set; }
        public int AnzahlMppt { get; set; }
        public Boolean HatDcFreischalter { get; set; }

        #region IXmlSerializable-Implementierung

        public XmlSchema GetSchema()
        {
            // No schema; XmlSerializer does not use one here.
            return null;
        }

        /// <summary>
        /// Liest die Elemente unter dem Element, auf dem der Reader steht, und verbraucht es ganz.
        /// </summary>
        public void ReadXml(XmlReader p_Reader)
        {
            // Skips whitespace and declarations so the reader stands on the element itself.
            p_Reader.MoveToContent();
            // An empty element such as <Wechselrichter/> has no end tag; reading past it leaves
            // every property at its default.
            if (p_Reader.IsEmptyElement)
            {
                p_Reader.Read();
                return;
            }

            // Remembered so the loop stops at the matching end tag.
            String l_Element = p_Reader.LocalName;
            p_Reader.ReadStartElement();
            while (!(p_Reader.NodeType == XmlNodeType.EndElement && p_Reader.LocalName == l_Element))
            {
                // Text, whitespace and comments are passed over; if the input ends first, the
                // method returns without reading an end tag.
                if (p_Reader.NodeType != XmlNodeType.Element)
                {
                    if (!p_Reader.Read())
                        return;
                    continue;
                }
                // Each ReadElementContentAs call consumes the whole element and moves on, so no
                // extra Read is needed. A missing element keeps the property's default, and a
                // repeated one leaves the last value.
                switch (p_Reader.LocalName)
                {
                    case "Checked": Checked = p_Reader.ReadElementContentAsBoolean(); break;
                    case "Name": Name = p_Reader.ReadElementContentAsString(); break;
                    case "Artikelnummer": Artikelnummer = p_Reader.ReadElementContentAsString(); break;
                    case "Nennleistung": Nennleistung = p_Reader.ReadElementContentAsDouble(); break;
                    case "WirkungsgradMax": WirkungsgradMax = p_Reader.ReadElementContentAsDouble(); break;
                    case "Nennspannung": Nennspannung = p_Reader.ReadElementContentAsDouble(); break;
                    case "PvGeneratorLeistungMax": PvGeneratorLeistungMax = p_Reader.ReadElementContentAsDouble(); break;
                    case "MppSpannungMin": MppSpannungMin = p_Reader.ReadElementContentAsDouble(); break;
                    case "StartSpannung": StartSpannung = p_Reader.ReadElementContentAsDouble(); break;
                    case "MppSpannungMax": MppSpannungMax = p_Reader.ReadElementContentAsDouble(); break;
                    case "LeerlaufspannungMax": LeerlaufspannungMax = p_Reader.ReadElementContentAsDouble(); break;
                    case "DcStromMax": DcStromMax = p_Reader.ReadElementContentAsDouble(); break;
                    case "Einspeisephasen": Einspeisephasen = p_Reader.ReadElementContentAsDouble(); break;
                    case "WirkungsgradEurop": WirkungsgradEurop = p_Reader.ReadElementContentAsDouble(); break;
                    case "Schutzart": Schutzart = p_Reader.ReadElementContentAsInt(); break;
                    case "GalvanischeTrennung": GalvanischeTrennung = p_Reader.ReadElementContentAsBoolean(); break;
                    case "AnzahlMppt": AnzahlMppt = p_Reader.ReadElementContentAsInt(); break;
                    case "HatDcFreischalter": HatDcFreischalter = p_Reader.ReadElementContentAsBoolean(); break;
                    // Skip consumes an unknown element together with its content, so files
                    // containing newer elements still load.
                    default: p_Reader.Skip(); break;
                }
            }
            // Consumes the end tag, leaving the caller's reader behind this element as the summary
            // promises.
            p_Reader.ReadEndElement();
        }

        public void WriteXml(XmlWriter p_Writer)
        {
            // XmlConvert writes "true"/"false" and numbers with a dot, e.g. 2.5 as "2.5" under a
            // German culture too, which the ReadElementContentAs calls read back.
            p_Writer.WriteElementString("Checked", XmlConvert.ToString(Checked));
            // A null Name is written as an empty element and reads back as an empty string.
            p_Writer.WriteElementString("Name", Name);
            p_Writer.WriteElementString("Artikelnummer", Artikelnummer);
            p_Writer.WriteElementString("Nennleistung", XmlConvert.ToString(Nennleistung));
            p_Writer.WriteElementString("WirkungsgradMax", XmlConvert.ToString(WirkungsgradMax));
            p_Writer.WriteElementString("Nennspannung", XmlConvert.ToString(Nennspannung));
            p_Writer.WriteElementString("PvGeneratorLeistungMax", XmlConvert.ToString(PvGeneratorLeistungMax));
            p_Writer.WriteElementString("MppSpannungMin", XmlConvert.ToString(MppSpannungMin));
            p_Writer.WriteElementString("StartSpannung", XmlConvert.ToString(StartSpannung));
            p_Writer.WriteElementString("MppSpannungMax", XmlConvert.ToString(MppSpannungMax));
            p_Writer.WriteElementString("LeerlaufspannungMax", XmlConvert.ToString(LeerlaufspannungMax));
            p_Writer.WriteElementString("DcStromMax", XmlConvert.ToString(DcStromMax));
            p_Writer.WriteElementString("Einspeisephasen", XmlConvert.ToString(Einspeisephasen));
            p_Writer.WriteElementString("WirkungsgradEurop", XmlConvert.ToString(WirkungsgradEurop));
            p_Writer.WriteElementString("Schutzart", XmlConvert.ToString(Schutzart));
            p_Writer.WriteElementString("GalvanischeTrennung", XmlConvert.ToString(GalvanischeTrennung));
            p_Writer.WriteElementString("AnzahlMppt", XmlConvert.ToString(AnzahlMppt));
            p_Writer.WriteElementString("HatDcFreischalter", XmlConvert.ToString(HatDcFreischalter));
        }

        #endregion

        #region Vergleich

        public override bool Equals(object p_Obj)
        {
            WechselrichterM l_Anderer = p_Obj as WechselrichterM;
            // Only WechselrichterM instances can be equal. Doubles are compared with
            // Double.Equals, which, unlike ==, counts two NaN values as equal.
            return l_Anderer != null
                && Checked == l_Anderer.Checked
                && String.Equals(Name, l_Anderer.Name)
                && String.Equals(Artikelnummer, l_Anderer.Artikelnummer)
                && Nennleistung.Equals(l_Anderer.Nennleistung)
                && WirkungsgradMax.Equals(l_Anderer.WirkungsgradMax)
                && Nennspannung.Equals(l_Anderer.Nennspannung)
                && PvGeneratorLeistungMax.Equals(l_Anderer.PvGeneratorLeistungMax)
                && MppSpannungMin.Equals(l_Anderer.MppSpannungMin)
                && StartSpannung.Equals(l_Anderer.StartSpannung)
                && MppSpannungMax.Equals(l_Anderer.MppSpannungMax)
                && LeerlaufspannungMax.Equals(l_Anderer.LeerlaufspannungMax)
                && DcStromMax.Equals(l_Anderer.DcStromMax)
                && Einspeisephasen.Equals(l_Anderer.Einspeisephasen)
                && WirkungsgradEurop.Equals(l_Anderer.WirkungsgradEurop)
                && Schutzart == l_Anderer.Schutzart
                && GalvanischeTrennung == l_Anderer.GalvanischeTrennung
                && AnzahlMppt == l_Anderer.AnzahlMppt
                && HatDcFreischalter == l_Anderer.HatDcFreischalter;
        }

        public override int GetHashCode()
        {
            // Equal objects share Artikelnummer and so the hash; a null article gives 0, and
            // objects that differ only in other fields fall into the same bucket.
            return Artikelnummer != null ? Artikelnummer.GetHashCode() : 0;
        }

        #endregion
    }
}
