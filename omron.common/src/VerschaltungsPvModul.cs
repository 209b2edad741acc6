/*
 * Wraps a PVModul article so it can act as an IPVModul, IArtikel and XML-serializable object.
 * Every property reads through the wrapped module, returns 0, null or an empty string when any
 * link in its chain is missing, and drops any value written to it. Clone and Copy build a new
 * wrapper around the same m_PvModul reference, and ReadXml/WriteXml round-trip it with an
 * XmlSerializer inside the caller's element. The electrical methods gather datasheet values and
 * pass them with fixed reference constants to the Galnelio.Berechnung.Elektrik.PVModul
 * calculations. Those values are the static ones, or the initial ones where they are requested and
 * set. calcETA_absolut combines the MPP current and voltage results with the module area.
 */
using System;
using Galnelio.Interface.Elektrik;
using Galnelio.Typ;
using Galnelio.Interface.Object;
using System.Xml;
using System.Xml.Serialization;
using Galnelio.Interface.Artikel;
using Galnelio.Artikel;
using Galnelio.Artikel.PVM.Data;
using Galnelio.Common.Data;
using Galnelio.Berechnung.Elektrik.Simulation;
namespace omron.common
{
    #region Klasse IPVModul
    /// <summary>
    /// Anpassung für die Verwendung mit IPVModul . PVModul muss verschaltet werden, 
    /// PVModul darf deshalb über Proprty-Grid nicht geändert werden
    /// </summary>
    [Serializable]
    public class VerschaltungsPvModul : IPVModul, ICloneable<IPVModul>, IArtikel, IObject, IXmlSerializable
    {
        #region Members

        /// <summary>
        /// Every property and calculation reads from this module. It stays null after the
        /// parameterless constructor until ReadXml fills it, which is why each getter checks it
        /// first.
        /// </summary>
        PVModul m_PvModul;
        #endregion

        #region Constructors
        /// <summary>
        /// Leaves m_PvModul null, so all getters return their empty defaults. Deserialization
        /// through IXmlSerializable needs this constructor and fills the module afterwards in
        /// ReadXml.
        /// </summary>
        public VerschaltungsPvModul() 
        {

        }
        public VerschaltungsPvModul(PVModul p_PvModul)
        {
            this.m_PvModul = p_PvModul;
        }
        #endregion

        #region Methods
        /// <summary>
        /// The new wrapper gets the same m_PvModul reference, not a copy of the module; PVModul is
        /// a reference type, as the as-cast in ReadXml requires. Both wrappers therefore read the
        /// same data.
        /// </summary>
        public IPVModul Clone()
        {
            return new VerschaltungsPvModul(this.m_PvModul);
        }
        #endregion

        #region IXmlSerializable Members

        /// <summary>
        /// IXmlSerializable expects null here; the XML layout is defined only by ReadXml and
        /// WriteXml.
        /// </summary>
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Expects the reader to be positioned on this object's own start element. It consumes that
        /// element, deserializes the nested PVModul element and then consumes the matching end
        /// element. This mirrors WriteXml, which writes only the PVModul inside the element the
        /// caller opened. Any previous m_PvModul is replaced.
        /// </summary>
        public void ReadXml(System.Xml.XmlReader p_Reader)
        {
            //Nodename
            p_Reader.ReadStartElement();

            //Document
            XmlSerializer ser = new XmlSerializer(typeof(PVModul));
            // The as-cast yields null instead of throwing when the result is not a PVModul, and
            // the getters then fall back to their defaults.
            m_PvModul = ser.Deserialize(p_Reader) as PVModul;
            p_Reader.ReadEndElement();
        }

        /// <summary>
        /// Writes only the PVModul element; the outer element comes from the caller, so ReadXml
        /// must skip exactly one wrapper level on each side.
        /// </summary>
        public void WriteXml(System.Xml.XmlWriter p_Writer)
        {
            XmlSerializer ser = new XmlSerializer(typeof(PVModul));
            ser.Serialize(p_Writer, this.m_PvModul);
        }
        #endregion

        #region IObject Members

        /// <summary>
        /// Selective reading is not available on this wrapper, so callers going through IObject get
        /// NotSupportedException.
        /// </summary>
        public bool ReadXmlSelect(System.Xml.XmlReader p_reader)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Same result as Clone, but typed as object for IObject.
        /// </summary>
        public object Copy()
        {
            return new VerschaltungsPvModul(this.m_PvModul);
        }

        public Type gettyp()
        {
            return this.GetType();
        }
        #endregion

        #region Properties

        #region IArtikel implementation


        public string Artikelnummer
        {
            get
            {
                return (m_PvModul == null) ? string.Empty : m_PvModul.Artikelnummer.ArtikelnummerSolS;
            }
            // Like every setter in this class, it discards the value. A write through the
            // interface, such as one from a property grid, is never stored, and the next get still
            // reads the wrapped module.
            set { }
        }

        public string Hersteller
        {
            get
            {
                return m_PvModul == null ? string.Empty : m_PvModul.Hersteller.Name;
            }
            set { }
        }

        public string Typ
        {
            get
            {
                // Picks the BESCHREIBUNG text of the module description, indexed by a newly
                // created CultureInfo. There is no setter, so Typ is read-only on this wrapper.
                return m_PvModul == null ? string.Empty : m_PvModul.Beschreibung[Beschreibungsart.BESCHREIBUNG][new CultureInfo()];
            }
        }

        public Galnelio.Typ.Unit Einheit
        {
            // Returns the unit of the first packaging-unit entry. A missing module, a null list
            // and an empty list all give null rather than reaching index 0.
            get { return (m_PvModul == null) ? null : ((m_PvModul.Verpackungseinheit == null) || (m_PvModul.Verpackungseinheit.Count == 0)) ? null : m_PvModul.Verpackungseinheit[0].Wert.Einheit; }
            set { }
        }
        #endregion

        /// <summary>
        /// Berechnet Die Absolute Effizienz des MPPTrackings
        /// die Einstrahlung welche auf das PV Modul kommt. und über Strom / Spannungsverhältnisse eine Effizienz berechnet
        /// </summary>
        /// <param name="p_temperatur_C"></param>
        /// <param name="p_einstrahlung_WProQm"></param>
        /// <returns>Absolute Effizienz des MPPTrackings</returns>
        public decimal calcETA_absolut(decimal p_temperatur_C, decimal p_einstrahlung_WProQm)
        {

            // The area check keeps the divisor from being zero when dimensions are missing,
            // because Flaeche_qm is 0 then. An irradiance of 0 with a positive area still makes
            // the divisor zero, and decimal division then throws DivideByZeroException.
            if (this.Flaeche_qm > 0)
            {
                // Flaeche_qm is the product of the millimetre width and length, so dividing by
                // 1,000,000 gives square metres; multiplying by irradiance then gives the incoming
                // power. Example: 1000 mm by 1600 mm gives 1,600,000, i.e. 1.6 m², which receives
                // 1600 W at 1000 W/m². With Impp 8 A and Umpp 30 V the MPP power is 240 W and the
                // result is 0.15. Both MPP values use the static datasheet values, not the initial
                // ones.
                return this.getIMpp_A(p_temperatur_C, p_einstrahlung_WProQm) * this.getUmpp_V(p_temperatur_C, p_einstrahlung_WProQm) / (this.Flaeche_qm / 1000000 * p_einstrahlung_WProQm);
            }
            else
            {
                return 0;
            }

        }

        /// <summary>
        /// Hands the datasheet Impp and its temperature coefficient to the shared calculation. With
        /// p_VerwendeInitialwerte, each value is swapped for its initial counterpart only when that
        /// counterpart is non-zero, because the initial getters return 0 when no initial data
        /// exists.
        /// </summary>
        public decimal getIMpp_A(decimal p_temperatur_C, decimal p_einstrahlung_WProQm, bool p_VerwendeInitialwerte = false)
        {
            // Einschalten aller Infos            
            decimal tIMpp = this.Impp_A;
            decimal tTK_IMpp = this.TK_Impp_AproK;

            // ist VerwendeInitialwerte gesetzt => Initialwert wird genommen falls er gesetzt ist
            if (p_VerwendeInitialwerte)
            {
                // Each value is replaced on its own. A module with an initial Impp but no initial
                // coefficient therefore combines the initial current with the static coefficient.
                if (Impp_Initial_A != 0) tIMpp = Impp_Initial_A;
                if (TK_Initial_Impp_AproK != 0) tTK_IMpp = TK_Initial_Impp_AproK;
            }

            // 25 and 1000 are the reference temperature in °C and the reference power density, as
            // labelled in the getUmpp_V call, i.e. the conditions of the table values.
            return Galnelio.Berechnung.Elektrik.PVModul.getIMpp_A(p_temperatur_C,
                p_einstrahlung_WProQm,
                tTK_IMpp,
                tIMpp,
                25,
                1000);
        }

        /// <summary>
        /// Same pattern as getIMpp_A, applied to the short-circuit current and its coefficient with
        /// the same reference constants.
        /// </summary>
        public decimal getIsc_A(decimal p_temperatur_C, decimal p_einstrahlung_WProQm, bool p_VerwendeInitialwerte = false)
        {
            // Einschalten aller Infos            
            decimal tIsc = this.Isc_A;
            decimal tTK_Isc = this.TK_Isc_AproK;

            // ist VerwendeInitialwerte gesetzt => Initialwert wird genommen falls er gesetzt ist
            if (p_VerwendeInitialwerte)
            {
                if (Isc_Initial_A != 0) tIsc = Isc_Initial_A;
                if (TK_Initial_Isc_AproK != 0) tTK_Isc = TK_Initial_Isc_AproK;
            }

            return Galnelio.Berechnung.Elektrik.PVModul.getIsc_A(p_temperatur_C,
                p_einstrahlung_WProQm,
                tTK_Isc,
                tIsc,
                25,
                1000);
        }

        /// <summary>
        /// Uses the short-circuit current as the photo current, always from static values because
        /// no initial flag is passed.
        /// </summary>
        public decimal getIph_A(decimal p_temperatur_C, decimal p_einstrahlung_WProQm)
        {
            return getIsc_A(p_temperatur_C, p_einstrahlung_WProQm);

        }

        public decimal getdiodenfaktor_n()
        {
            return 0;
        }

        public decimal gettemperaturkoef_C0()
        {
            return 0;
        }

        public decimal getserienwiderstand_Rs()
        {
            return 0;
        }

        public decimal getI0_A(decimal p_temperatur_K)
        {
            return 0;
        }


        /// <summary>
        /// Collects six datasheet values, each optionally replaced by a non-zero initial
        /// counterpart. It passes them together with the cell technology from getZellTechnologie
        /// and the number of cells in series.
        /// </summary>
        public decimal getUmpp_V(decimal p_temperatur_C, decimal p_einstrahlung_WProQm, bool p_VerwendeInitialwerte = false)
        {
            // Einschalten aller Infos            
            decimal tUoc = this.Uoc_V;
            decimal tUmpp = this.Umpp_V;
            decimal tIsc = this.Isc_A;
            decimal tIMpp = this.Impp_A;
            decimal tTK_IMpp = this.TK_Impp_AproK;
            decimal tTK_Umpp= this.TK_Umpp_VproK;

            // ist VerwendeInitialwerte gesetzt => Initialwert wird genommen falls er gesetzt ist
            if (p_VerwendeInitialwerte)
            {
                if (Uoc_Initial_V != 0) tUoc = Uoc_Initial_V;
                if (Umpp_Initial_V != 0) tUmpp = Umpp_Initial_V;
                if (Isc_Initial_A != 0) tIsc = Isc_Initial_A;
                if (Impp_Initial_A != 0) tIMpp = Impp_Initial_A;
                if (TK_Initial_Impp_AproK != 0) tTK_IMpp = TK_Initial_Impp_AproK;                
                if (TK_Initial_Umpp_VproK != 0) tTK_Umpp = TK_Initial_Umpp_VproK;
            }

            // All arguments are decimals, so their order must match the called method exactly,
            // because a swapped pair still compiles. The trailing constants are identical in
            // getUoc_V and the four-argument getUmpp_V.
            return Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(p_temperatur_C,
                p_einstrahlung_WProQm,
                getZellTechnologie(this.Zellenmaterial),
                this.ZellenInReihe,
                tUoc,
                tUmpp,
                tIsc,
                tIMpp,
                tTK_IMpp,
                tTK_Umpp,
                /* Egap des Moduls */ 10000,
                1.8E-19m,
                /* Elementarladung der Elektronen */ 1.6022E-19m,
                /* Temperatur 25°C in K */ 298,
                /* Differenz Celsius - Kelvin */ 273,
                /* Referenztemp. Tabellenwerte */ 25,
                /* Referenz Leistungsdichte */ 1000,
                1.38E-23m);
        }

        /// <summary>
        /// Works like getUmpp_V, but also passes the Uoc temperature coefficient. That coefficient
        /// is likewise replaced by its initial value when requested and non-zero.
        /// </summary>
        public decimal getUoc_V(decimal p_temperatur_C, decimal p_einstrahlung_WProQm, bool p_VerwendeInitialwerte = false)
        {
            // Einschalten aller Infos            
            decimal tUoc = this.Uoc_V;
            decimal tUmpp = this.Umpp_V;
            decimal tIsc = this.Isc_A;
            decimal tIMpp = this.Impp_A;
            decimal tTK_IMpp = this.TK_Impp_AproK;
            decimal tTK_Umpp = this.TK_Umpp_VproK;
            decimal tTK_Uoc = this.TK_Uoc_VproK;

            // ist VerwendeInitialwerte gesetzt => Initialwert wird genommen falls er gesetzt ist
            if (p_VerwendeInitialwerte)
            {
                if (Uoc_Initial_V != 0) tUoc = Uoc_Initial_V;
                if (Umpp_Initial_V != 0) tUmpp = Umpp_Initial_V;
                if (Isc_Initial_A != 0) tIsc = Isc_Initial_A;
                if (Impp_Initial_A != 0) tIMpp = Impp_Initial_A;
                if (TK_Initial_Impp_AproK != 0) tTK_IMpp = TK_Initial_Impp_AproK;
                if (TK_Initial_Umpp_VproK != 0) tTK_Umpp = TK_Initial_Umpp_VproK;
                if (TK_Initial_Uoc_VproK != 0) tTK_Uoc = TK_Initial_Uoc_VproK;
            }

            return Galnelio.Berechnung.Elektrik.PVModul.getUoc_V(p_temperatur_C,
                p_einstrahlung_WProQm,
                getZellTechnologie(this.Zellenmaterial),
                this.ZellenInReihe,
                tUoc,
                tUmpp,
                tIsc,
                tIMpp,
                tTK_IMpp,
                tTK_Umpp,
                tTK_Uoc,
                /* Egap des Moduls */ 10000,
                1.8E-19m,
                /* Elementarladung der Elektronen */ 1.6022E-19m,
                /* Temperatur 25°C in K */ 298,
                /* Differenz Celsius - Kelvin */ 273,
                /* Referenztemp. Tabellenwerte */ 25,
                /* Referenz Leistungsdichte */ 1000,
                1.38E-23m);
        }

        /// <summary>
        /// The caller supplies the voltage coefficient. p_TKFuerBerechnung fills the slot that the
        /// three-argument overload fills with TK_Umpp_VproK, so neither the static nor the initial
        /// Umpp coefficient is used, even with p_VerwendeInitialwerte set.
        /// </summary>
        public decimal getUmpp_V(decimal p_temperatur_C, decimal p_einstrahlung_WProQm, bool p_VerwendeInitialwerte, decimal p_TKFuerBerechnung)
        {
            // Einschalten aller Infos            
            decimal tUoc = this.Uoc_V;
            decimal tUmpp = this.Umpp_V;
            decimal tIsc = this.Isc_A;
            decimal tIMpp = this.Impp_A;
            decimal tTK_IMpp = this.TK_Impp_AproK;

            // ist VerwendeInitialwerte gesetzt => Initialwert wird genommen falls er gesetzt ist
            if (p_VerwendeInitialwerte)
            {
                if (Uoc_Initial_V != 0) tUoc = Uoc_Initial_V;
                if (Umpp_Initial_V != 0) tUmpp = Umpp_Initial_V;
                if (Isc_Initial_A != 0) tIsc = Isc_Initial_A;
                if (Impp_Initial_A != 0) tIMpp = Impp_Initial_A;
                if (TK_Initial_Impp_AproK != 0) tTK_IMpp = TK_Initial_Impp_AproK;
            }

            return Galnelio.Berechnung.Elektrik.PVModul.getUmpp_V(p_temperatur_C,
                p_einstrahlung_WProQm,
                getZellTechnologie(this.Zellenmaterial),
                this.ZellenInReihe,
                tUoc,
                tUmpp,
                tIsc,
                tIMpp,
                tTK_IMpp,
                p_TKFuerBerechnung,
                /* Egap des Moduls */ 10000,
                1.8E-19m,
                /* Elementarladung der Elektronen */ 1.6022E-19m,
                /* Temperatur 25°C in K */ 298,
                /* Differenz Celsius - Kelvin */ 273,
                /* Referenztemp. Tabellenwerte */ 25,
                /* Referenz Leistungsdichte */ 1000,
                1.38E-23m);
        }

        /// <summary>
        /// Maps the module's cell material to the calculation's cell technology: AUK gives amorph,
        /// CIS gives thinfilm and SILIZIUM gives Si. Any other material falls through to Poly.
        /// </summary>
        private Celltechnology getZellTechnologie(Zellenmaterial p_Zelltechnologie)
        {
            if(p_Zelltechnologie == Zellenmaterial.AUK)
            {
                return Celltechnology.amorph;
            }
            else if(p_Zelltechnologie == Zellenmaterial.CIS)
            {
                return Celltechnology.thinfilm;
            }
            else if (p_Zelltechnologie == Zellenmaterial.SILIZIUM)
            {
                return Celltechnology.Si;

            }else
            {
                return Celltechnology.Poly;
            }
        }
        #endregion


        #region IPVModul Member

        public Galnelio.Typ.Zellen Zelltechnologie
        {
            get { return this.m_PvModul == null || this.m_PvModul.Zelle == null ? null : this.m_PvModul.Zelle.Zellen; }
            set { }
        }

        public Galnelio.Typ.Zellenmaterial Zellenmaterial
        {
            // Feeds getZellTechnologie in every voltage calculation. It is null when the module or
            // its cell data is missing.
            get { return this.m_PvModul == null || this.m_PvModul.Zelle == null ? null : this.m_PvModul.Zelle.Zellenmaterial; }
            set { }
        }

        public Galnelio.Typ.Anschluss TypDCAnschluss
        {
            get { return this.m_PvModul == null || this.m_PvModul.Anschlusskabel == null ? null : this.m_PvModul.Anschlusskabel.Anschluss; }
            set { }
        }

        public decimal ETA_STC_absolut
        {
            // Each numeric getter follows this chain: it returns 0 if the module or any
            // intermediate object is null. Otherwise it returns the stored value cast to double
            // and then to decimal. A double that is NaN, infinite or beyond decimal's range makes
            // the second cast throw OverflowException.
            get { return this.m_PvModul == null || this.m_PvModul.Wirkungsgrad == null || this.m_PvModul.Wirkungsgrad.Eta_Absolut == null ? 0 :(decimal)(double)this.m_PvModul.Wirkungsgrad.Eta_Absolut.Wert; }
            set { }
        }

        public decimal TK_Uoc_VproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Uoc == null || this.m_PvModul.Uoc.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Uoc.Value_Statisch.TK; }
            set { }
        }

        public decimal TK_Umpp_VproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Umpp == null || this.m_PvModul.Umpp.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Umpp.Value_Statisch.TK; }
            set { }
        }

        public decimal TK_Isc_AproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Isc == null || this.m_PvModul.Isc.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Isc.Value_Statisch.TK; }
            set { }
        }

        public decimal TK_Impp_AproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Impp == null || this.m_PvModul.Impp.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Impp.Value_Statisch.TK; }
            set { }
        }

        public decimal TK_Pmpp_WproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Pmpp == null || this.m_PvModul.Pmpp.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Pmpp.Value_Statisch.TK; }
            set { }
        }

        public decimal Uoc_V
        {
            // Reads Value_Statisch; the _Initial getters below read Value_Initial of the same
            // quantity instead. The get methods treat the 0 default of those initial getters as
            // not set.
            get { return this.m_PvModul == null || this.m_PvModul.Uoc == null || this.m_PvModul.Uoc.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Uoc.Value_Statisch.Value; }
            set { }
        }

        public decimal Isc_A
        {
            get { return this.m_PvModul == null || this.m_PvModul.Isc == null || this.m_PvModul.Isc.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Isc.Value_Statisch.Value; }
            set { }
        }

        public decimal Umpp_V
        {
            get { return this.m_PvModul == null || this.m_PvModul.Umpp == null || this.m_PvModul.Umpp.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Umpp.Value_Statisch.Value; }
            set { }
        }

        public decimal Impp_A
        {
            get { return this.m_PvModul == null || this.m_PvModul.Impp == null || this.m_PvModul.Impp.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Impp.Value_Statisch.Value; }
            set { }
        }

        public decimal Uoc_Initial_V
        {
            get { return this.m_PvModul == null || this.m_PvModul.Uoc == null || this.m_PvModul.Uoc.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Uoc.Value_Initial.Value; }
            set { }
        }

        public decimal Isc_Initial_A
        {
            get { return this.m_PvModul == null || this.m_PvModul.Isc == null || this.m_PvModul.Isc.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Isc.Value_Initial.Value; }
            set { }
        }

        public decimal Umpp_Initial_V
        {
            get { return this.m_PvModul == null || this.m_PvModul.Umpp == null || this.m_PvModul.Umpp.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Umpp.Value_Initial.Value; }
            set { }
        }

        public decimal Impp_Initial_A
        {
            get { return this.m_PvModul == null || this.m_PvModul.Impp == null || this.m_PvModul.Impp.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Impp.Value_Initial.Value; }
            set { }
        }

        public decimal TK_Initial_Uoc_VproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Uoc == null || this.m_PvModul.Uoc.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Uoc.Value_Initial.TK; }
            set { }
        }

        public decimal TK_Initial_Umpp_VproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Umpp == null || this.m_PvModul.Umpp.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Umpp.Value_Initial.TK; }
            set { }
        }

        public decimal TK_Initial_Isc_AproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Isc == null || this.m_PvModul.Isc.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Isc.Value_Initial.TK; }
            set { }
        }

        public decimal TK_Initial_Impp_AproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Impp == null || this.m_PvModul.Impp.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Impp.Value_Initial.TK; }
            set { }
        }

        public decimal TK_Initial_Pmpp_WproK
        {
            get { return this.m_PvModul == null || this.m_PvModul.Pmpp == null || this.m_PvModul.Pmpp.Value_Initial == null ? 0 : (decimal)(double)this.m_PvModul.Pmpp.Value_Initial.TK; }
            set { }
        }

        public decimal Pmpp_W
        {
            get { return this.m_PvModul == null || this.m_PvModul.Pmpp == null || this.m_PvModul.Pmpp.Value_Statisch == null ? 0 : (decimal)(double)this.m_PvModul.Pmpp.Value_Statisch.Value; }
            set { }
        }

        public decimal UmaxSystem_V
        {
            get { return this.m_PvModul == null || this.m_PvModul.ElektrischeBelastbarkeit == null || this.m_PvModul.ElektrischeBelastbarkeit.MaxSystemspannung == null ? 0 : (decimal)(double)this.m_PvModul.ElektrischeBelastbarkeit.MaxSystemspannung.Wert; }
            set { }
        }

        public int ZellenInReihe
        {
            // Cells in series from the cell model parameters, read as int. It is 0 when no module,
            // cell or model parameters exist, and it is passed to both voltage calculations.
            get { return this.m_PvModul == null || this.m_PvModul.Zelle == null || this.m_PvModul.Zelle.ModelParameter == null ? 0 : (int)this.m_PvModul.Zelle.ModelParameter.InReihe.Wert; }
            set { }
        }

        public decimal Egap
        {
            get { return this.m_PvModul == null || this.m_PvModul.Zelle == null || this.m_PvModul.Zelle.ModelParameter == null ? 0 : (decimal)(double)this.m_PvModul.Zelle.ModelParameter.Egap.Wert; }
            set { }
        }

        public decimal Breite_mm
        {
            get { return this.m_PvModul == null || this.m_PvModul.Abmessung == null || this.m_PvModul.Abmessung.Breite == null ? 0 : (decimal)(double)this.m_PvModul.Abmessung.Breite.Wert; }
            set { }
        }

        public decimal Laenge_mm
        {
            get { return this.m_PvModul == null || this.m_PvModul.Abmessung == null || this.m_PvModul.Abmessung.Laenge == null ? 0 : (decimal)(double)this.m_PvModul.Abmessung.Laenge.Wert; }
           set { }
        }


        public decimal Flaeche_qm
        {
            // Multiplies the same Breite and Laenge values that Breite_mm and Laenge_mm return, so
            // the product is in square millimetres, which calcETA_absolut divides by 1,000,000. It
            // is 0 when either dimension is missing, and it has no setter.
            get { return this.m_PvModul == null || this.m_PvModul.Abmessung == null || this.m_PvModul.Abmessung.Breite == null || this.m_PvModul.Abmessung.Laenge == null ? 0 : (decimal)(double)(this.m_PvModul.Abmessung.Breite.Wert * this.m_PvModul.Abmessung.Laenge.Wert); }
         }

        #endregion
    }
    #endregion
}
