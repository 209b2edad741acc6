/*
 * Describes an article that adds voltage and current limits, dimensions, input and output
 * connections, an installation site, plus and minus fuses and a surge arrester to the BasisArtikel
 * data, each mapped to an XML element. Instances are built empty, from a BasisArtikel plus
 * explicit values, or from another instance. Value equality first applies BasisArtikel's
 * comparison, then checks the runtime type, then compares each added property. Both instance
 * Equals overloads delegate to that static method, and the ICloneable clone delegates to the copy
 * constructor.
 */
using System.Xml.Serialization;
using Galnelio.Common.Data;
using Galnelio.Typ;
namespace Galnelio.Artikel
{
    public class Modulverteiler : BasisArtikel, System.IEquatable<Modulverteiler>, System.ICloneable
    {
        public Modulverteiler()
            : base()
        {
        }
        public Modulverteiler(Modulverteiler p_Modulverteiler)
            : base(p_Modulverteiler)
        {
            // A null source still reaches the base constructor, but then every added property
            // keeps its default value.
            if (p_Modulverteiler != null)
            {
                this.Umax = p_Modulverteiler.Umax;
                this.Imax_Pro_Eingang = p_Modulverteiler.Imax_Pro_Eingang;
                this.Imax_Gesamt = p_Modulverteiler.Imax_Gesamt;
                this.Abmessung = p_Modulverteiler.Abmessung;
                this.Anschluss_Eingang = p_Modulverteiler.Anschluss_Eingang;
                this.Anschluss_Ausgang = p_Modulverteiler.Anschluss_Ausgang;
                this.Aufstellort = p_Modulverteiler.Aufstellort;
                this.Sicherung_Plus = p_Modulverteiler.Sicherung_Plus;
                this.Sicherung_Minus = p_Modulverteiler.Sicherung_Minus;
                this.Uebersapnnungsableiter = p_Modulverteiler.Uebersapnnungsableiter;
            }
        }
        /// <summary>
        /// The values are assigned as passed, with no null checks, so any of these properties can
        /// end up null.
        /// </summary>
        public Modulverteiler(BasisArtikel p_BasisArtikel, WertMitEinheit p_Umax, WertMitEinheit p_Imax_Pro_Eingang, WertMitEinheit p_Imax_Gesamt, Abmessung p_Abmessung, Anschluss p_Anschluss_Eingang, Anschluss p_Anschluss_Ausgang, Aufstellort p_Aufstellort, Sicherung p_Sicherung_Plus, Sicherung p_Sicherung_Minus, Uebersapnnungsableiter p_Uebersapnnungsableiter)
            : base(p_BasisArtikel)
        {
            this.Umax = p_Umax;
            this.Imax_Pro_Eingang = p_Imax_Pro_Eingang;
            this.Imax_Gesamt = p_Imax_Gesamt;
            this.Abmessung = p_Abmessung;
            this.Anschluss_Eingang = p_Anschluss_Eingang;
            this.Anschluss_Ausgang = p_Anschluss_Ausgang;
            this.Aufstellort = p_Aufstellort;
            this.Sicherung_Plus = p_Sicherung_Plus;
            this.Sicherung_Minus = p_Sicherung_Minus;
            this.Uebersapnnungsableiter = p_Uebersapnnungsableiter;
        }

        [XmlElement(ElementName = "MAXIMALE_EINGANGSSPANNUNG")]
        public WertMitEinheit Umax { get; set; }

        [XmlElement(ElementName = "MAXIMALER_STROM_PRO_EINGANG")]
        public WertMitEinheit Imax_Pro_Eingang { get; set; }

        [XmlElement(ElementName = "MAXIMALER_STROM_GESAMT")]
        public WertMitEinheit Imax_Gesamt { get; set; }

        [XmlElement(ElementName = "ABMESSUNG")]
        public Abmessung Abmessung { get; set; }

        [XmlElement(ElementName = "ANSCHLUSS_EINGANG")]
        public Anschluss Anschluss_Eingang { get; set; }

        [XmlElement(ElementName = "ANSCHLUSS_AUSGANG")]
        public Anschluss Anschluss_Ausgang { get; set; }

        [XmlElement(ElementName = "AUFSTELL_ORT")]
        public Aufstellort Aufstellort { get; set; }

        [XmlElement(ElementName = "SICHERUNG_PLUS")]
        public Sicherung Sicherung_Plus { get; set; }

        [XmlElement(ElementName = "SICHERUNG_MINUS")]
        public Sicherung Sicherung_Minus { get; set; }

        [XmlElement(ElementName = "UEBERSPANNUNGSABLEITER")]
        public Uebersapnnungsableiter Uebersapnnungsableiter { get; set; }

        /// <summary>
        /// This hides BasisArtikel.Equals. A call made through the BasisArtikel name skips the
        /// property checks below.
        /// </summary>
        public static new bool Equals(object p1, object p2)
        {
            // The BasisArtikel comparison runs first, so a mismatch in the inherited data returns
            // false before any added property is read.
            if (!BasisArtikel.Equals(p1, p2))
                return false;

            // Only p1's exact runtime type is tested. An instance of a class derived from
            // Modulverteiler passed as p1 therefore always returns false.
            if (p1 == null || !p1.GetType().Equals(typeof(Modulverteiler)))
                return false;

            Modulverteiler v1 = (Modulverteiler)p1;
            Modulverteiler v2 = (Modulverteiler)p2;

            // Each property is compared with its own type's static Equals. The first difference
            // returns false, so the order of the checks only decides which one stops the loop.
            if (!WertMitEinheit.Equals(v1.Umax, v2.Umax))
                return false;

            if (!WertMitEinheit.Equals(v1.Imax_Pro_Eingang, v2.Imax_Pro_Eingang))
                return false;

            if (!WertMitEinheit.Equals(v1.Imax_Gesamt, v2.Imax_Gesamt))
                return false;

            if (!Anschluss.Equals(v1.Anschluss_Eingang, v2.Anschluss_Eingang))
                return false;

            if (!Anschluss.Equals(v1.Anschluss_Ausgang, v2.Anschluss_Ausgang))
                return false;

            if (!Abmessung.Equals(v1.Abmessung, v2.Abmessung))
                return false;

            if (!Sicherung.Equals(v1.Sicherung_Plus, v2.Sicherung_Plus))
                return false;

            if (!Sicherung.Equals(v1.Sicherung_Minus, v2.Sicherung_Minus))
                return false;

            if (!Aufstellort.Equals(v1.Aufstellort, v2.Aufstellort))
                return false;

            // The surge arrester goes through Base.Equals rather than a type-specific comparer
            // like the other properties.
            if (!Base.Equals(v1.Uebersapnnungsableiter, v2.Uebersapnnungsableiter))
                return false;

            return true;
        }

        /// <summary>
        /// Overrides the inherited Equals, so calls made through an object reference also compare
        /// the junction box properties.
        /// </summary>
        public override bool Equals(object p)
        {
            // Routes object-based comparisons, such as those made by collections, to the static
            // property-by-property check.
            return Modulverteiler.Equals(this, p);
        }

        public bool Equals(Modulverteiler other)
        {
            // The typed IEquatable overload gives the same result as the object overload.
            return Modulverteiler.Equals(this, other);
        }

        /// <summary>
        /// This is an explicit interface implementation, so callers reach it only through an
        /// ICloneable reference. It copies all properties through the copy constructor.
        /// </summary>
        object System.ICloneable.Clone()
        {
            return new Modulverteiler(this);
        }

    }
}
