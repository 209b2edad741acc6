/*
 * Wraps a catalogue inverter record (Sol.Artikel.Wechselrichter) so that it can be used through
 * the IWechselrichter interface. Most getters read one value from the record, such as a limit, a
 * loss or a connection detail, and convert it to decimal. When the record or the needed sub-object
 * is null, they fall back to 0, empty, null or UNBEKANNT. Interface members that the record has no
 * data for return fixed defaults, and almost every setter discards the value it is given. The only
 * writable state is CosPhi. XML persistence goes through IXmlSerializable, which nests the
 * record's own XmlSerializer output inside this wrapper's element.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.Schema;
using Galnelio.Interface.Elektrik;
using Sol = Galnelio;
using Galnelio.Artikel.WR.Data;
using Galnelio.Artikel.Data;

namespace omron.common
{
    /// <summary>
    /// The serializable state is the wrapped record plus a local cos phi, and only the record goes
    /// through ReadXml and WriteXml. As a result, a CosPhi value set before writing is not restored
    /// on reading, and a read instance starts with 1.
    /// </summary>
    [Serializable]
    public class VerschaltungsWechselrichter : IWechselrichter, IXmlSerializable
    {
        /// <summary>
        /// The wrapped record is null after the parameterless constructor until ReadXml fills it,
        /// which is why most getters test it before reading. The tracker-index methods,
        /// getAnzahlAnschlussklemmen and ListMPPTracker dereference it directly, so they need a
        /// record to be present.
        /// </summary>
        private Sol.Artikel.Wechselrichter m_Wechselrichter;
        /// <summary>
        /// Defaults to 1 and is read and written only through CosPhi. Copy and Clone build new
        /// instances, so their copies start at 1 again.
        /// </summary>
        private double m_Cohsphi = 1;


        #region .ctor
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create the instance before it
        /// calls ReadXml.
        /// </summary>
        public VerschaltungsWechselrichter()
        {
        }

        public VerschaltungsWechselrichter(Sol.Artikel.Wechselrichter p_Wechselrichter)
        {
            // Stores the reference as given, so changes made to the record elsewhere show up in
            // every getter here.
            this.m_Wechselrichter = p_Wechselrichter;
        }
        #endregion

        #region IXmlSerializable

        public XmlSchema GetSchema()
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// The reader is expected to stand on this wrapper's start element. ReadStartElement steps
        /// into it, the serializer consumes exactly one Wechselrichter element, and ReadEndElement
        /// leaves the reader after the wrapper. Skipping either call would leave the reader
        /// misaligned for the next sibling. If the inner content deserializes to another type, the
        /// `as` cast stores null.
        /// </summary>
        public void ReadXml(XmlReader p_Reader)
        {
            p_Reader.ReadStartElement();
            XmlSerializer _Serializer = new XmlSerializer(typeof(Sol.Artikel.Wechselrichter));
            this.m_Wechselrichter = _Serializer.Deserialize(p_Reader) as Sol.Artikel.Wechselrichter;
            p_Reader.ReadEndElement();
        }

        /// <summary>
        /// Writes only the inner record element. XmlSerializer writes the enclosing wrapper element
        /// itself around WriteXml output, so this matches the start and end element that ReadXml
        /// expects.
        /// </summary>
        public void WriteXml(XmlWriter p_Writer)
        {
            XmlSerializer _Serializer = new XmlSerializer(typeof(Sol.Artikel.Wechselrichter));
            _Serializer.Serialize(p_Writer, this.m_Wechselrichter);
        }

        public bool ReadXmlSelect(XmlReader p_reader)
        {
            throw new NotImplementedException();
        }

        #endregion

        /// <summary>
        /// Like Clone, this shares the same record reference rather than copying it, and it does
        /// not carry over m_Cohsphi.
        /// </summary>
        public object Copy()
        {
            return new VerschaltungsWechselrichter(this.m_Wechselrichter);
        }

        public IWechselrichter Clone()
        {
            return new VerschaltungsWechselrichter(this.m_Wechselrichter);
        }

        public Type gettyp()
        {
            return this.GetType();
        }

        public string Artikelnummer
        {
            get
            {
                if (this.m_Wechselrichter == null)
                    return System.String.Empty;

                // Throws if the record has no Artikelnummer object, because only the record itself
                // is checked.
                return this.m_Wechselrichter.Artikelnummer.ArtikelnummerSolS;
            }
            // Unlike the other writable members, assigning here throws NotImplementedException
            // instead of being ignored.
            set { throw new NotImplementedException(); }
        }

        public string Hersteller
        {
            get
            {
                if (this.m_Wechselrichter == null)
                    return System.String.Empty;

                return this.m_Wechselrichter.Hersteller.Name;
            }
            // Empty setter, so assignments have no effect. The same holds for every other empty
            // setter below.
            set
            {
            }
        }

        public string Typ
        {
            get
            {
                if (this.m_Wechselrichter == null)
                    return System.String.Empty;

                // Selects the description of kind BESCHREIBUNG and indexes it with a newly
                // constructed Sol.Common.Data.CultureInfo, which is not the System.Globalization
                // type.
                return this.m_Wechselrichter.Beschreibung[Galnelio.Typ.Beschreibungsart.BESCHREIBUNG][new Sol.Common.Data.CultureInfo()];
            }
        }

        public Sol.Typ.Unit Einheit
        {
            get
            {
                if (this.m_Wechselrichter == null)
                    return null;

                // Both a missing list and an empty list give null, so callers must handle a null
                // unit.
                if (this.m_Wechselrichter.Verpackungseinheit == null || this.m_Wechselrichter.Verpackungseinheit.Count == 0)
                    return null;

                // Only the first packaging unit counts. For example, with the units [piece,
                // pallet], the unit of the piece entry's value is returned.
                return this.m_Wechselrichter.Verpackungseinheit[0].Wert.Einheit;
            }
            set
            {
            }
        }

        /// <summary>
        /// Sums the terminal counts of all trackers. For example, trackers with 2 and 3 terminals
        /// give 5, while a null or empty tracker list gives 0.
        /// </summary>
        public int getAnzahlAnschlussklemmen()
        {
            if (this.m_Wechselrichter.Mppt != null && this.m_Wechselrichter.Mppt.Count > 0)
            {
                int _AnzKlemmen = 0;
                foreach (Sol.Artikel.WR.Data.MppTracker i_Tracker in this.m_Wechselrichter.Mppt)
                {
                    _AnzKlemmen = _AnzKlemmen + i_Tracker.AnschlussklemmenAnzahl;
                }
                return _AnzKlemmen;
            }
            else
                return 0;
        }

        public int getAnzahlAnschlussklemmen(int p_IndexMPPTracker)
        {
            // The bound check compares against Count - 1. With 2 trackers, index 1 passes and
            // reads Mppt[1], while index 2 fails and returns 0 instead of throwing.
            if (this.m_Wechselrichter.Mppt != null && this.m_Wechselrichter.Mppt.Count - 1 >= p_IndexMPPTracker)
            {
                return this.m_Wechselrichter.Mppt[p_IndexMPPTracker].AnschlussklemmenAnzahl;
            }
            else
                return 0;
        }

        /// <summary>
        /// Reads the device-wide DC current limit. IdcNenn_A returns this same IDCMax value.
        /// </summary>
        public decimal getIdcMax_A()
        {
            if (this.m_Wechselrichter == null || this.m_Wechselrichter.IDCMax == null)
                return 0;

            return (decimal)this.m_Wechselrichter.IDCMax.Wert;
        }

        public decimal getIdcMax_A(int p_IndexMPPTracker)
        {
            if (this.m_Wechselrichter.Mppt != null && this.m_Wechselrichter.Mppt.Count - 1 >= p_IndexMPPTracker)
            {
                // Unlike the device-wide overload, this does not check IMax for null before
                // reading Wert.
                return (decimal)this.m_Wechselrichter.Mppt[p_IndexMPPTracker].IMax.Wert;
            }
            else
                return 0;
        }

        /// <summary>
        /// Reads the device-wide PMax. PpvMax_W, PdcNenn_W and this method all return the same
        /// value.
        /// </summary>
        public decimal getPdcMax_W()
        {
            if (this.m_Wechselrichter == null || this.m_Wechselrichter.PMax == null)
                return 0;

            return (decimal)this.m_Wechselrichter.PMax.Wert;
        }

        public decimal getPdcMax_W(int p_IndexMPPTracker)
        {
            if (this.m_Wechselrichter.Mppt != null && this.m_Wechselrichter.Mppt.Count - 1 >= p_IndexMPPTracker)
            {
                return (decimal)this.m_Wechselrichter.Mppt[p_IndexMPPTracker].PMax.Wert;
            }
            else
                return 0;
        }

        /// <summary>
        /// The members from here to StandardCableLossACAbsolute have no source in the record, so
        /// they return empty or 0 and ignore assignments.
        /// </summary>
        public string Type { get { return string.Empty; } set { } }
        public string Category { get { return string.Empty; } set { } }
        public string ProductFamilyName { get { return string.Empty; } set { } }
        public decimal StandardCableLossDCAbsolute { get { return 0; } set { } }
        public decimal StandardCableLossACAbsolute { get { return 0; } set { } }

        public decimal PpvMin_W
        {
            get
            {
                // Returns 0 both when the record is missing and when it has no PMin. The value
                // alone does not show which case applied.
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.PMin == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.PMin.Wert;
            }
            set { }
        }

        /// <summary>
        /// There is no optimum PV power in the record, so this is always 0.
        /// </summary>
        public decimal PpvOpt_W { get { return 0; } set { } }

        public decimal PpvMax_W
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.PMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.PMax.Wert;
            }
            set { }
        }

        /// <summary>
        /// These input-voltage, frequency and partial-load efficiency values are fixed at 0, so any
        /// calculation that reads them sees zero rather than a real figure.
        /// </summary>
        public decimal Uein1Max_V { get { return 0; } set { } }
        public decimal Uein2Max_V { get { return 0; } set { } }
        public decimal UBetriebMax_V { get { return 0; } set { } }
        public decimal ACFrequenz2_Hz { get { return 0; } set { } }
        public decimal EtaP5_Absolute { get { return 0; } set { } }
        public decimal EtaP10_Absolute { get { return 0; } set { } }
        public decimal EtaP20_Absolute { get { return 0; } set { } }
        public decimal EtaP30_Absolute { get { return 0; } set { } }
        public decimal EtaP50_Absolute { get { return 0; } set { } }
        public decimal EtaP100_Absolute { get { return 0; } set { } }
        public Galnelio.Typ.WechselrichterTechnologie WechselrichterTechnologieMS
        {
            get
            {
                // Falls back to UNBEKANNT when there is no record or no technology value.
                // WechselrichterTechnologie further down applies the same logic.
                if (this.m_Wechselrichter != null && this.m_Wechselrichter.WechselrichterTechnologie != null)
                    return this.m_Wechselrichter.WechselrichterTechnologie;

                return Sol.Typ.WechselrichterTechnologie.UNBEKANNT;
            }
            set { }
        }

        public decimal StandardTensionCableLossAbsolute { get { return 0; } set { } }

        public List<IMPPTracker> ListMPPTracker
        {
            get
            {
                // Each get builds a new list of new MPPTracker objects, so editing the list or its
                // items does not change the wrapped record. The setter is ignored.
                List<IMPPTracker> _Liste = new List<IMPPTracker>(); 

                // An absent or empty tracker list gives null, not an empty list, so callers must
                // check for null before they iterate.
                if (this.m_Wechselrichter.Mppt != null && this.m_Wechselrichter.Mppt.Count > 0)
                {
                    foreach (Sol.Artikel.WR.Data.MppTracker i_Tracker in this.m_Wechselrichter.Mppt)
                    {
                        MPPTracker _Tracker = new MPPTracker();
                        _Tracker.AnzahlAnschlussklemmen = i_Tracker.AnschlussklemmenAnzahl;
                        // IMax and PMax are read without null checks, unlike in PdcMaxProMpp_W.
                        _Tracker.IdcMax_A = (decimal)i_Tracker.IMax.Wert;
                        _Tracker.PdcMax_W = (decimal)i_Tracker.PMax.Wert;
                        _Liste.Add(_Tracker);
                    }
                    return _Liste;
                }
                else
                    return null;
            }
            set
            {
            }
        }

        /// <summary>
        /// There is no separate nominal DC current in the record, so this mirrors IDCMax, the same
        /// value that getIdcMax_A() returns.
        /// </summary>
        public decimal IdcNenn_A
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.IDCMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.IDCMax.Wert;
            }
            set
            {
            }
        }

        /// <summary>
        /// Mirrors PMax, the same source as getPdcMax_W() and PpvMax_W.
        /// </summary>
        public decimal PdcNenn_W
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.PMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.PMax.Wert;
            }
            set
            {
            }
        }

        public decimal UmppMin_V
        {
            get
            {
                // The MPP voltage window is taken from the first tracker only. For an inverter
                // whose trackers have different ranges, the later trackers are not considered here
                // or in UmppMax_V.
                if (this.m_Wechselrichter == null
                    || this.m_Wechselrichter.Mppt == null
                    || this.m_Wechselrichter.Mppt.Count == 0
                    || this.m_Wechselrichter.Mppt[0].MPPBereich == null
                    || this.m_Wechselrichter.Mppt[0].MPPBereich.UmppMin == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Mppt[0].MPPBereich.UmppMin.Wert;
            }
            set
            {
            }
        }

        public decimal UmppMax_V
        {
            get
            {
                if (this.m_Wechselrichter == null
                    || this.m_Wechselrichter.Mppt == null
                    || this.m_Wechselrichter.Mppt.Count == 0
                    || this.m_Wechselrichter.Mppt[0].MPPBereich == null
                    || this.m_Wechselrichter.Mppt[0].MPPBereich.UmppMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Mppt[0].MPPBereich.UmppMax.Wert;
            }
            set
            {
            }
        }

        public decimal UacNenn_V
        {
            get
            {
                // The AC voltage values come from the UAC block, and each one needs the block and
                // the specific value to be present, otherwise the result is 0.
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.UAC == null || this.m_Wechselrichter.UAC.UNenn == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.UAC.UNenn.Wert;
            }
            set { }
        }

        /// <summary>
        /// AC power is given in VA, read from PACMax. The nominal counterpart comes from PACNenn.
        /// </summary>
        public decimal PacMax_VA
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.PACMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.PACMax.Wert;
            }
            set { }
        }

        public decimal PacNenn_VA
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.PACNenn == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.PACNenn.Wert;
            }
            set { }
        }

        public decimal PeinspeisungAb_W
        {
            get
            {
                // The loss values (EinspeisungAb, Standby, Eigenverbrauch) all come from the
                // Verluste block and give 0 if that block or the single value is missing.
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Verluste == null || this.m_Wechselrichter.Verluste.EinspeisungAb == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Verluste.EinspeisungAb.Wert;
            }
            set { }
        }

        public decimal Pstandby_W
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Verluste == null || this.m_Wechselrichter.Verluste.Standby == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Verluste.Standby.Wert;
            }
            set { }
        }

        public decimal ACFrequenz_Hz { get { return 0; } set { } }

        /// <summary>
        /// The efficiencies are passed through as stored in the record, with 0 when one is absent.
        /// </summary>
        public decimal EtaMax_Absolute
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Maxwirkungsgrad == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Maxwirkungsgrad.Wert;
            }
            set { }
        }

        public decimal EtaEuro_Absolute
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Europaeischerwirkungsgrad == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Europaeischerwirkungsgrad.Wert;
            }
            set { }
        }

        /// <summary>
        /// AnzahlAnzuschliessenderPhasen returns this same EinspeisephasenAnzahl value.
        /// </summary>
        public int AnzahlEinspeisePhasen
        {
            get
            {
                if (this.m_Wechselrichter == null)
                    return 0;

                return this.m_Wechselrichter.EinspeisephasenAnzahl;
            }
            set { }
        }

        public decimal UdcMax_V
        {
            get
            {
                // Takes the DC voltage limit from the first tracker's UMax. An inverter with no
                // trackers reports 0.
                if (this.m_Wechselrichter == null
                    || this.m_Wechselrichter.Mppt == null
                    || this.m_Wechselrichter.Mppt.Count == 0
                    || this.m_Wechselrichter.Mppt[0].UMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Mppt[0].UMax.Wert;
            }
            set { }
        }

        /// <summary>
        /// Like UdcMax_V, this uses the first tracker only, and it differs from the device-wide
        /// PMax returned by getPdcMax_W().
        /// </summary>
        public decimal PdcMaxProMpp_W
        {
            get
            {
                if (this.m_Wechselrichter == null
                    || this.m_Wechselrichter.Mppt == null
                    || this.m_Wechselrichter.Mppt.Count == 0
                    || this.m_Wechselrichter.Mppt[0].PMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Mppt[0].PMax.Wert;
            }
            set { }
        }

        public decimal UacMax_V
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.UAC == null || this.m_Wechselrichter.UAC.UMax == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.UAC.UMax.Wert;
            }
            set { }
        }

        public decimal UacMin_V
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.UAC == null || this.m_Wechselrichter.UAC.UMin == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.UAC.UMin.Wert;
            }
            set { }
        }

        public decimal PeigenverbrauchBeiBetrieb_W
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Verluste == null || this.m_Wechselrichter.Verluste.Eigenverbrauch == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.Verluste.Eigenverbrauch.Wert;
            }
            set { }
        }

        public int SchutzartIP
        {
            get
            {
                // Without a placement record, the protection rating reads 0.
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Aufstellort == null)
                    return 0;

                return this.m_Wechselrichter.Aufstellort.Schutzart;
            }
            set { }
        }

        /// <summary>
        /// Unlike ListMPPTracker, a missing tracker list gives 0 here instead of null.
        /// </summary>
        public int AnzahlMppTracker
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.Mppt == null)
                    return 0;

                return this.m_Wechselrichter.Mppt.Count;
            }
        }

        public Galnelio.Typ.Anschluss TypDCAnschluss
        {
            get
            {
                // The connection type falls back to UNBEKANNT, while the cross-section values
                // below fall back to 0.
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.AnschlussDC == null || this.m_Wechselrichter.AnschlussDC.AnschlussTyp == null)
                    return Galnelio.Typ.Anschluss.UNBEKANNT;

                return this.m_Wechselrichter.AnschlussDC.AnschlussTyp;
            }
            set { }
        }

        /// <summary>
        /// The DC input cross-sections come from AnschlussDC and the AC output cross-sections from
        /// AnschlussAC, each read separately.
        /// </summary>
        public decimal minEingangsquerschnitt_qmm
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.AnschlussDC == null || this.m_Wechselrichter.AnschlussDC.MinQuerschnitt == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.AnschlussDC.MinQuerschnitt.Wert;
            }
            set { }
        }

        public decimal maxEingangsquerschnitt_qmm
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.AnschlussDC == null || this.m_Wechselrichter.AnschlussDC.MaxQuerschnitt == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.AnschlussDC.MaxQuerschnitt.Wert;
            }
            set { }
        }

        public decimal minAusgangsquerschnitt_qmm
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.AnschlussAC == null || this.m_Wechselrichter.AnschlussAC.MinQuerschnitt == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.AnschlussAC.MinQuerschnitt.Wert;
            }
            set { }
        }

        public decimal maxAusgangsquerschnitt_qmm
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.AnschlussAC == null || this.m_Wechselrichter.AnschlussAC.MaxQuerschnitt == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.AnschlussAC.MaxQuerschnitt.Wert;
            }
            set { }
        }

        public bool DCFreischalter
        {
            get
            {
                // A missing record reads as having no integrated DC isolator.
                if (this.m_Wechselrichter != null)
                    return this.m_Wechselrichter.IntegrierterDCFreischalter;

                return false;
            }
            set { }
        }

        public Galnelio.Typ.WechselrichterTechnologie WechselrichterTechnologie
        {
            get
            {
                if (this.m_Wechselrichter != null && this.m_Wechselrichter.WechselrichterTechnologie != null)
                    return this.m_Wechselrichter.WechselrichterTechnologie;

                return Sol.Typ.WechselrichterTechnologie.UNBEKANNT;
            }
            set { }
        }

        public bool IstAktuell
        {
            get
            {
                // True only when version data exists and the record is not marked Abgekuendigt. A
                // missing record or a missing version both read as not current.
                if (this.m_Wechselrichter != null && this.m_Wechselrichter.Version != null)
                    return !this.m_Wechselrichter.Version.Abgekuendigt;

                return false;
            }
            set { }
        }

        /// <summary>
        /// These have no counterpart in the record, so the string-inverter flag is false and the
        /// voltage multiplier is 0.
        /// </summary>
        public bool istStrangWechselrichter { get { return false; } set { } }
        public decimal multiplikatorFuerMaxSystemSpannungPVM { get { return 0; } set { } }
        
        public int AnzahlAnzuschliessenderPhasen
        {
            get
            {
                if (this.m_Wechselrichter == null)
                    return 0;

                return this.m_Wechselrichter.EinspeisephasenAnzahl;
            }
            set { }
        }

        /// <summary>
        /// Reads PBezugFuerLV, with 0 when it is absent.
        /// </summary>
        public decimal BezugsleistungLV_W
        {
            get
            {
                if (this.m_Wechselrichter == null || this.m_Wechselrichter.PBezugFuerLV == null)
                    return 0;

                return (decimal)this.m_Wechselrichter.PBezugFuerLV.Wert;
            }
            set { }
        }

        public decimal UStartMin { get { return 0; } set { } }

        /// <summary>
        /// The catalogue record holds no line "power ratio -> max. string Umpp" and no combinable
        /// storage units: 0 means no line, the list is empty.
        /// </summary>
        public double LvUmppMaxX1 { get { return 0; } }
        public double LvUmppMaxY1 { get { return 0; } }
        public double LvUmppMaxX2 { get { return 0; } }
        public double LvUmppMaxY2 { get { return 0; } }
        /// <summary>
        /// Returns a new empty list on each get, so items added by a caller are not kept.
        /// </summary>
        public List<string> KombinierbarePvSpeicher { get { return new List<string>(); } }

        /// <summary>
        /// Returns null rather than an empty dictionary, and assignments are dropped.
        /// </summary>
        public Dictionary<double, double> CosPhiZuWirkleistung { get { return null; } set { } }

        public WirkungsgradkurveListe Wirkungsgradkurven
        {
            get
            {
                // Returns null when there is no record. Otherwise it returns the record's
                // efficiency curve list as it is.
                if (this.m_Wechselrichter == null)
                    return null;

                return this.m_Wechselrichter.Wirkungsgradliste;
            }
        }

        /// <summary>
        /// The only property whose setter stores anything. The value is kept in m_Cohsphi and
        /// survives neither XML round trips nor Copy or Clone.
        /// </summary>
        public double CosPhi
        {
            get
            {
                return this.m_Cohsphi;
            }
            set
            {
                this.m_Cohsphi = value;
            }
        }
    }
}
