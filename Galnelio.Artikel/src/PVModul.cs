using System;
using System.Xml.Serialization;
using System.Xml;
using Galnelio.Common.Base;
using Galnelio.Common.Struct;
using Galnelio.Artikel.Data;

using Galnelio.Artikel.PVM.Data;
using Galnelio.Artikel.PVM.Enum;
using Galnelio.Artikel.PVM.Reader;
using Galnelio.Artikel.PVM.Writer;
using Galnelio.Common.Data;
using Galnelio.Common.Enum;

namespace Galnelio.Artikel
{
    [Serializable()]
    [XmlRoot("PVMODUL")]
    public class PVModul : BasisArtikel, IEquatable<PVModul>, ICloneable
    {
        // Konstruktoren
        public PVModul() : base() { }

        /// <summary>
        /// The base data is copied first, then each set module field is copied, and missing fields
        /// stay null.
        /// </summary>
        public PVModul(PVModul p_PVModul)
            : base(p_PVModul)
        {
            if (p_PVModul != null)
            {
                // Elektrische Daten setzen
                if (p_PVModul.Impp != null)
                {
                    Impp = p_PVModul.Impp.Copy();
                }
                if (p_PVModul.Isc != null)
                {
                    Isc = p_PVModul.Isc.Copy();
                }
                if (p_PVModul.Umpp != null)
                {
                    Umpp = p_PVModul.Umpp.Copy();
                }
                if (p_PVModul.Uoc != null)
                {
                    Uoc = p_PVModul.Uoc.Copy();
                }

                if (p_PVModul.Pmpp != null)
                {
                    Pmpp = p_PVModul.Pmpp.Copy();
                }

                if (p_PVModul.Abmessung != null)
                {
                    Abmessung = p_PVModul.Abmessung.Copy();
                }

                if (p_PVModul.Zelle != null)
                {
                    Zelle = p_PVModul.Zelle.Copy();
                }
                // Anschlusskabel
                if (p_PVModul.Anschlusskabel != null)
                {
                    Anschlusskabel = p_PVModul.Anschlusskabel.Copy();
                }
                if (p_PVModul.Rahmen != null)
                {
                    Rahmen = p_PVModul.Rahmen.Copy();
                }
                if (p_PVModul.Wirkungsgrad != null)
                {
                    Wirkungsgrad = p_PVModul.Wirkungsgrad.Copy();
                }
                if (p_PVModul.ElektrischeBelastbarkeit != null)
                {
                    ElektrischeBelastbarkeit = p_PVModul.ElektrischeBelastbarkeit.Copy();
                }
                if (p_PVModul.ZulaessigesPotenzial != null)
                {
                    ZulaessigesPotenzial = p_PVModul.ZulaessigesPotenzial.Copy();
                }
            }
        }

        [XmlElement(ElementName = "IMPP")]
        public Elektrisch Impp { get; set; }
        [XmlElement(ElementName = "ISC")]
        public Elektrisch Isc { get; set; }
        [XmlElement(ElementName = "UMPP")]
        public Elektrisch Umpp { get; set; }
        [XmlElement(ElementName = "UOC")]
        public Elektrisch Uoc { get; set; }
        [XmlElement(ElementName = "PMPP")]
        public Elektrisch Pmpp { get; set; }
        [XmlElement(ElementName = "ABMESSUNG")]
        public Abmessung Abmessung { get; set; }
        [XmlElement(ElementName = "ZELLE")]
        public Zelle Zelle { get; set; }
        [XmlElement(ElementName = "ANSCHLUSSKABEL")]
        public Anschlusskabel Anschlusskabel { get; set; }
        [XmlElement(ElementName = "RAHMEN")]
        public Rahmen Rahmen { get; set; }
        [XmlElement(ElementName = "WIRKUNGSGRAD")]
        public Wirkungsgrad Wirkungsgrad { get; set; }
        [XmlElement(ElementName = "ELEKTRISCHE_BELASTBARKEIT")]
        public ElektrischeBelastbarkeit ElektrischeBelastbarkeit { get; set; }
        [XmlElement(ElementName = "POTENTIAL_ZULAESSIG")]
        public ZulaessigesPotenzial ZulaessigesPotenzial { get; set; }

        public PVModul Copy()
        {
            // Copy and ICloneable.Clone both go through the copy constructor, so they copy the
            // same fields.
            return new PVModul(this);
        }
        #region operatoren

        /// <summary>
        /// Test auf Gleichheit zweier PV-Modul vom Typ Pvmodul.
        /// </summary>
        /// <param name="p_ObjA">Erster PV-Modul</param>
        /// <param name="p_ObjB">Zweiter PV-Modul</param>
        /// <returns>true, wenn gleich</returns>
        public static bool Equals(Object p_ObjA, Object p_ObjB)
        {
            // The base comparison runs first, so a mismatch in the shared article data returns
            // false before any module field is read.
            if (!(BasisArtikel.Equals(p_ObjA, p_ObjB)))
                return false;
            // Once the base data matches, anything that is not a PVModul counts as equal here.
            if (!(p_ObjA is PVModul))
                return true;
            PVModul p1 = p_ObjA as PVModul;
            PVModul p2 = p_ObjB as PVModul;
            //1. Felder Prüfen
            if (p1.Impp != p2.Impp)
                return false;
            if (p1.Isc != p2.Isc)
                return false;
            if (p1.Umpp != p2.Umpp)
                return false;
            if (p1.Uoc != p2.Uoc)
                return false;
            if (p1.Pmpp != p2.Pmpp)
                return false;
            if (p1.Abmessung != p2.Abmessung)
                return false;
            if (p1.Anschlusskabel != p2.Anschlusskabel)
                return false;
            if (p1.Zelle != p2.Zelle)
                return false;
            if (p1.Rahmen != p2.Rahmen)
                return false;
            if (p1.Wirkungsgrad != p2.Wirkungsgrad)
                return false;
            if (p1.ElektrischeBelastbarkeit != p2.ElektrischeBelastbarkeit)
                return false;
            if (p1.ZulaessigesPotenzial != p2.ZulaessigesPotenzial)
                return false;
            return true;
        }

        /// <summary>
        /// Test auf Gleichheit der angegebenen Objekte.
        /// </summary>
        /// <param name="p_ObjA">PVModul A</param>
        /// <param name="p_ObjB">PVModul B</param>
        /// <returns>true, wenn gleich</returns>
        public static bool operator ==(PVModul p_ObjA, PVModul p_ObjB)
        {
            // The static Equals is used for both operands, so null handling depends on
            // BasisArtikel.Equals.
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Test auf Ungleichheit der angegebenen Objekte.
        /// </summary>
        /// <param name="p_ObjA">PVModul A</param>
        /// <param name="p_ObjB">PVModul B</param>
        /// <returns>False, wenn gleich</returns>
        public static bool operator !=(PVModul p_ObjA, PVModul p_ObjB)
        {
            return ! Equals(p_ObjA, p_ObjB);
        }
        /// <summary>Test, ob die Instanz dem angegebenen Objekt entspricht.
        /// </summary>
        ///<param name="obj">Mit der aktuellen Instanz zu vergleichendes Objekt
        ///</param>
        ///<returns>true, wenn <paramref name="obj"/> und die aktuelle Instanz den gleichen Typ haben und ihre Felder übereinstimmen; andernfalls false.
        /// </returns>
        public override bool Equals(object obj)
        {
            // The cast gives null for a non-PVModul argument, so the comparison goes through the
            // static Equals above.
            return PVModul.Equals((object) this, (obj as PVModul));
        }
        /// <summary>Gibt einen Hashcode für diese Instanz zurück.</summary>
        ///<returns>Ganzzahliger Hashcode mit 32 Bit Vorzeichen für die aktuelle Instanz.
        ///</returns>
        public override int GetHashCode()
        {
            // The hash uses only the base article data, so modules that are equal by the rules
            // above also get the same hash.
            return base.GetHashCode();
        }
        #endregion
        #region IEquatable<PVModul> Members

        /// <summary>Test auf Gleichheit der übergebenen Instanz.
        /// </summary>
        ///<param name="other">Ein mit diesem Objekt zu vergleichendes Objekt.
        ///</param>
        ///<returns>true, wenn der übergebene Parameter gleich der übergebenen Instanz ist; andernfalls false.
        /// </returns>
        public bool Equals(PVModul other)
        {
            return PVModul.Equals((object)this, (other as PVModul));
        }
        #region ICopy Members

        object ICloneable.Clone()
        {
            return Copy();
        }
        #endregion

        #endregion
    }
}
