using Galnelio.Common.Data;
using System;
using System.Xml.Serialization;
using Galnelio.Typ;

namespace Galnelio.Artikel
{
    /// <summary>
    /// Module clamp that extends BasisArtikel with the allowed module thickness range and the clamp
    /// type.
    /// </summary>
    public class Modulklemme : BasisArtikel, IEquatable<Modulklemme>, ICloneable
    {
        [XmlElement(ElementName = "ZULAESSIGEMODULDICKE")]
        public MinMAx ZulaessigeModuldicke { get; set; }
        [XmlElement(ElementName = "KLEMMENTYP")]
        public Typ.Modulklemme Klemmentyp { get; set; }

        public Modulklemme()
        { }

        public Modulklemme(BasisArtikel p_Basisartikel, MinMAx p_ZulaessigeModuldicke, Typ.Modulklemme p_Klemmentyp) : base(p_Basisartikel)
        {
            this.ZulaessigeModuldicke = p_ZulaessigeModuldicke;
            this.Klemmentyp = p_Klemmentyp;
        }

        /// <summary>
        /// p_Klemme must not be null, because its properties are read before the chained
        /// constructor runs.
        /// </summary>
        public Modulklemme(Modulklemme p_Klemme) : this(p_Klemme, p_Klemme.ZulaessigeModuldicke, p_Klemme.Klemmentyp)
        { }

        /// <summary>
        /// Only the clamp fields are compared here, and the BasisArtikel fields are not part of
        /// this equality.
        /// </summary>
        public static bool Equals(object p_ObjA, object p_ObjB)
        {
            // Überprüft ob die Objekte auf den gleichen Speicherbereich zeigen
            // somit auch automatisch die Übergabe von 2x null
            if (p_ObjB == p_ObjA)
                return true;

            // ist das Objekt A null kann Gleichheit auch ausgeschlossen werden
            // da A und B nicht gleich da oben abgefangen
            // im weiteren Verlauf kann Objekt A dann als vorhanden angesehen werden
            if (p_ObjA == null)
                return false;

            // ist das Objekt B null kann Gleichheit auch ausgeschlossen werden
            if (p_ObjB == null)
                return false;

            // sind die Objekte nicht vom gleichen Typ ist eine Gleichheit auch ausgeschlossen
            if (!p_ObjA.GetType().Equals(p_ObjB.GetType()))
                return false;

            // ist das Objekt nicht vom Typ Modulklemme wird die Gleichheit abgelehnt
            if (!(p_ObjA is Modulklemme))
                return false;

            // zuweisung der Objekte auf eine entsprechende Variable zur vereinfachung
            // des weiteren quelltextes
            Modulklemme Klemme_A = p_ObjA as Modulklemme;
            Modulklemme Klemme_B = p_ObjB as Modulklemme;

            // vergleiche Moduldicke und Klemmentyp
            if (!MinMAx.Equals(Klemme_A.ZulaessigeModuldicke, Klemme_B.ZulaessigeModuldicke))
                return false;
            // The clamp type is compared through Base.Equals.
            if (!Base.Equals(Klemme_A.Klemmentyp, Klemme_B.Klemmentyp))
                return false;

            // sind alle überprüfungen gesamt durchgelaufen und können keine unterschiede festgestellt werden ist die funktion erfolgreich
            return true;
        }

        public override bool Equals(object obj)
        {
            return Equals(this, obj);
        }

        public bool Equals(Modulklemme other)
        {
            return Equals(this, other);
        }

        /// <summary>
        /// The hash uses only the runtime type, which Equals requires to match.
        /// </summary>
        public override int GetHashCode()
        {
            return this.GetType().GetHashCode();
        }
    }
}
