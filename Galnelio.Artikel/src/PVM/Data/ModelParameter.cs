/*
 * Holds a set of model parameters, each a WertMitEinheit, mapped to fixed XML element names so
 * that XmlSerializer can write and read the object. Copy, Clone and the copy constructor all end
 * in the copy constructor, which runs each non-null property through its own Copy(). Equality
 * compares all twelve properties by value. The static Equals does that work, and both operators
 * and both instance Equals overloads hand off to it. The hash code uses only InReihe.
 */
using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;

namespace Galnelio.Artikel.PVM.Data
{
    /// <summary>
    /// [Serializable] marks the class for runtime serialization, while the XmlElement names on the
    /// properties set the tag names in XML output.
    /// </summary>
    [Serializable]
    public class ModelParameter : IEquatable<ModelParameter>, ICloneable
    {
        #region Constructor
        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create the object before it
        /// fills in the properties, and every property starts as null.
        /// </summary>
        public ModelParameter() { }

        /// <summary>
        /// Takes ten of the twelve properties. Rpa_Ohm and Rpb_Ohm have no parameter here, so they
        /// stay null.
        /// </summary>
        public ModelParameter(WertMitEinheit p_InReihe,
            WertMitEinheit p_Spannung_V,
            WertMitEinheit p_Egap,
            WertMitEinheit p_Rp_Ohm, 
            WertMitEinheit p_RSa_Ohm, 
            WertMitEinheit p_RSb_Ohm, 
            WertMitEinheit p_RS100W_Ohm,
            WertMitEinheit p_RS200W_Ohm,
            WertMitEinheit p_RS700W_Ohm,
            WertMitEinheit p_RS1000W_Ohm)
        {
            // Each line checks for null first, because calling Copy() on a null argument would
            // throw a NullReferenceException; a null argument simply leaves its property null.
            if (p_InReihe != null) InReihe = p_InReihe.Copy();
            if (p_Spannung_V != null) Spannung_V = p_Spannung_V.Copy();
            if (p_Egap != null) Egap = p_Egap.Copy();
            if (p_Rp_Ohm != null) Rp_Ohm = p_Rp_Ohm.Copy();
            if (p_RSa_Ohm != null) RSa_Ohm = p_RSa_Ohm.Copy();
            if (p_RSb_Ohm != null) RSb_Ohm = p_RSb_Ohm.Copy();
            if (p_RS100W_Ohm != null) RS100W_Ohm = p_RS100W_Ohm.Copy();
            if (p_RS200W_Ohm != null) RS200W_Ohm = p_RS200W_Ohm.Copy();
            if (p_RS700W_Ohm != null) RS700W_Ohm = p_RS700W_Ohm.Copy();
            if (p_RS1000W_Ohm != null) RS1000W_Ohm = p_RS1000W_Ohm.Copy();
        }

        /// <summary>
        /// Covers all twelve properties, including Rpa_Ohm and Rpb_Ohm. A null source gives an
        /// object whose properties are all null, the same as the parameterless constructor.
        /// </summary>
        public ModelParameter(ModelParameter p_ModelParameter)
        {
            if (p_ModelParameter != null)
            {
                if (p_ModelParameter.InReihe != null) InReihe = p_ModelParameter.InReihe.Copy();
                if (p_ModelParameter.Spannung_V != null) Spannung_V = p_ModelParameter.Spannung_V.Copy();
                if (p_ModelParameter.Egap != null) Egap = p_ModelParameter.Egap.Copy();
                if (p_ModelParameter.Rp_Ohm != null) Rp_Ohm = p_ModelParameter.Rp_Ohm.Copy();
                if (p_ModelParameter.Rpa_Ohm != null) Rpa_Ohm = p_ModelParameter.Rpa_Ohm.Copy();
                if (p_ModelParameter.Rpb_Ohm != null) Rpb_Ohm = p_ModelParameter.Rpb_Ohm.Copy();
                if (p_ModelParameter.RSa_Ohm != null) RSa_Ohm = p_ModelParameter.RSa_Ohm.Copy();
                if (p_ModelParameter.RSb_Ohm != null) RSb_Ohm = p_ModelParameter.RSb_Ohm.Copy();
                if (p_ModelParameter.RS100W_Ohm != null) RS100W_Ohm = p_ModelParameter.RS100W_Ohm.Copy();
                if (p_ModelParameter.RS200W_Ohm != null) RS200W_Ohm = p_ModelParameter.RS200W_Ohm.Copy();
                if (p_ModelParameter.RS700W_Ohm != null) RS700W_Ohm = p_ModelParameter.RS700W_Ohm.Copy();
                if (p_ModelParameter.RS1000W_Ohm != null) RS1000W_Ohm = p_ModelParameter.RS1000W_Ohm.Copy();
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Anzahl der Zellen in Reihe
        /// </summary>
        [XmlElement(ElementName = "IN_REIHE")]
        public WertMitEinheit InReihe { get; set; }
        /// <summary>
        /// Spannung bei M.P.P.
        /// </summary>
        [XmlElement(ElementName = "SPANNUNG")]
        public WertMitEinheit Spannung_V { get; set; }
        /// <summary>
        /// Energieabstand des Halbleitermaterials
        /// </summary>
        [XmlElement(ElementName = "EGAP")]
        public WertMitEinheit Egap { get; set; }
        /// <summary>
        /// Parallelwiderstand und der Nebenschlußperoration
        /// </summary>
        [XmlElement(ElementName = "RP_OHM")]
        public WertMitEinheit Rp_Ohm { get; set; }
        /// <summary>
        /// Parallelwiderstand und der Nebenschlußperoration CdTe
        /// </summary>
        [XmlElement(ElementName = "RPA_OHM")]
        public WertMitEinheit Rpa_Ohm { get; set; }
        /// <summary>
        /// Paralleldiode CdTe
        /// </summary>
        [XmlElement(ElementName = "RPB_OHM")]
        public WertMitEinheit Rpb_Ohm { get; set; }
        /// <summary>
        /// VDIODE CIGS
        /// </summary>
        [XmlElement(ElementName = "RSA_OHM")]
        public WertMitEinheit RSa_Ohm { get; set; }
        /// <summary>
        /// VDIODE CdTe
        /// </summary>
        [XmlElement(ElementName = "RSB_OHM")]
        public WertMitEinheit RSb_Ohm { get; set; }
        /// <summary>
        /// RSERIESa bei 100 W/m2 auf Zelle
        /// </summary>
        [XmlElement(ElementName = "RS_100W_OHM")]
        public WertMitEinheit RS100W_Ohm { get; set; }
        /// <summary>
        /// RSERIESa bei 200 W/m2 auf Zelle
        /// </summary>
        [XmlElement(ElementName = "RS_200W_OHM")]
        public WertMitEinheit RS200W_Ohm { get; set; }
        /// <summary>
        /// RSERIESa bei 700 W/m2 auf Zelle
        /// </summary>
        [XmlElement(ElementName = "RS_700W_OHM")]
        public WertMitEinheit RS700W_Ohm { get; set; }
        /// <summary>
        /// RSERIESa bei 1000 W/m2 auf Zelle
        /// </summary>
        [XmlElement(ElementName = "RS_1000W_OHM")]
        public WertMitEinheit RS1000W_Ohm { get; set; }

        #endregion Properties

        #region Allgemeine Funktionen

        /// <summary>
        /// Hands off to the copy constructor, so any property that is null here is also null in the
        /// result.
        /// </summary>
        public ModelParameter Copy()
        {
            ModelParameter lCopy = new ModelParameter(this);
            return lCopy;
        }

        /// <summary>
        /// Checks nulls first: two nulls count as equal, and one null against a non-null counts as
        /// unequal. The casts to object make these plain reference checks; without them, == on
        /// ModelParameter would call this method again and recurse without end.
        /// </summary>
        public static bool Equals(ModelParameter p_ObjA, ModelParameter p_ObjB)
        {
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            else if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;

            // Compares the twelve properties in declaration order with WertMitEinheit's !=
            // operator and returns false at the first mismatch, so the result is true only when
            // none of them differs.
            if (p_ObjB.InReihe != p_ObjA.InReihe) return false;
            if (p_ObjB.Spannung_V != p_ObjA.Spannung_V) return false;
            if (p_ObjB.Egap != p_ObjA.Egap) return false;
            if (p_ObjB.Rp_Ohm != p_ObjA.Rp_Ohm) return false;
            if (p_ObjB.Rpa_Ohm != p_ObjA.Rpa_Ohm) return false;
            if (p_ObjB.Rpb_Ohm != p_ObjA.Rpb_Ohm) return false;
            if (p_ObjB.RSa_Ohm != p_ObjA.RSa_Ohm) return false;
            if (p_ObjB.RSb_Ohm != p_ObjA.RSb_Ohm) return false;
            if (p_ObjB.RS100W_Ohm != p_ObjA.RS100W_Ohm) return false;
            if (p_ObjB.RS200W_Ohm != p_ObjA.RS200W_Ohm) return false;
            if (p_ObjB.RS700W_Ohm != p_ObjA.RS700W_Ohm) return false;
            if (p_ObjB.RS1000W_Ohm != p_ObjA.RS1000W_Ohm) return false;

            return true;
        }

        #endregion AllgemeineFunktionen
        #region Operatoren

        /// <summary>
        /// Both operators pass straight to the static Equals, which handles null on either side.
        /// </summary>
        public static bool operator ==(ModelParameter p_ObjA, ModelParameter p_ObjB)
        {
            return Equals(p_ObjA, p_ObjB);
        }

        public static bool operator !=(ModelParameter p_ObjA, ModelParameter p_ObjB)
        {
            return !Equals(p_ObjA, p_ObjB);
        }

        #endregion Operatoren
        #region Schnittstellenimplementierung
        #region ICloneable
        /// <summary>
        /// Liefert eine Kopie dieses Objektes
        /// </summary>
        /// <returns></returns>
        public virtual object Clone()
        {
            // Returns the Copy() result typed as object, as ICloneable requires.
            return this.Copy();
        }
        #endregion ICloneable
        #region IEqualable
        /// <summary>
        /// Vergleicht das Objekt auf Gleichheit mit einem anderem
        /// </summary>
        /// <param name="other">Vergleichsobjekt</param>
        /// <returns>true wenn Objekt gleich</returns>
        public override bool Equals(object other)
        {
            // The as cast gives null for any argument that is not a ModelParameter. Since this is
            // never null, the static Equals then returns false.
            return Equals(this, other as ModelParameter);
        }

        public override int GetHashCode()
        {
            // Hashes only InReihe and returns 0 when it is null, so instances that differ only in
            // other properties share a hash code.
            return ((object)InReihe == null) ? 0 : InReihe.GetHashCode();
        }

        /// <summary>
        /// Typed overload for IEquatable&lt;ModelParameter&gt;, giving the same result as
        /// Equals(object) for a ModelParameter argument.
        /// </summary>
        public bool Equals(ModelParameter other)
        {
            return Equals(this, other);
        }
        #endregion IEqualable
        #endregion Schnittstellenimplementierung
    }
}
