/*
 * Describes an XML-serializable Wechselrichter: Name, Artikelnummer, double ratings and limits for
 * power, efficiency, voltage and DC current, int Schutzart and AnzahlMppt, and boolean hardware
 * flags.
 */
using System;
using System.Xml.Serialization;

namespace omron.contracts.models
{
    public interface IWechselrichterM : IXmlSerializable
    {
        /// <summary>
        /// Checked is a settable flag on each instance, separate from the rating data.
        /// </summary>
        Boolean Checked              { get; set; }
        String Name                  { get; set; }
        String Artikelnummer         { get; set; }
        Double Nennleistung          { get; set; }
        Double WirkungsgradMax       { get; set; }
        Double Nennspannung          { get; set; }
        Double PvGeneratorLeistungMax { get; set; }
        Double MppSpannungMin        { get; set; }
        Double StartSpannung         { get; set; }
        Double MppSpannungMax        { get; set; }
        Double LeerlaufspannungMax   { get; set; }
        Double DcStromMax            { get; set; }
        /// <summary>
        /// Einspeisephasen is typed Double, unlike the int AnzahlMppt.
        /// </summary>
        Double Einspeisephasen       { get; set; }
        Double WirkungsgradEurop     { get; set; }
        int Schutzart                { get; set; }
        Boolean GalvanischeTrennung  { get; set; }
        int AnzahlMppt               { get; set; }
        Boolean HatDcFreischalter    { get; set; }
    }
}
