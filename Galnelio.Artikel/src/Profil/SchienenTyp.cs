using Galnelio.Artikel.Data;
using Galnelio.Artikel.Profil.Data;
using Galnelio.Common.Base;
using Galnelio.Common.Data;
using Galnelio.Common.Data.DB;
using Galnelio.Common.Interface;
using Galnelio.Typ;
using System;
using System.Xml.Serialization;

namespace Galnelio.Artikel.Profil
{

    /// <summary>
    ///   Schienentyp Klasse
    /// </summary>
    [Serializable()]
    [XmlRoot("SCHIENENTYP")]
    public partial class Schienentyp : IEquatable<Schienentyp>, IComparable<Schienentyp>, IPrimaerschluesselObjekt, IEquatable<IPrimaerschluesselObjekt>, ICloneable
    {
        /// <summary>
        ///   Tabelle der Spannweiten
        /// </summary>
        [XmlElement(ElementName = "SPANNWEITEN_TABELLE")]
        public Galnelio.Common.Data.Tabelle.Tabelle Spannweitentabelle { get; set; }

        /// <summary>
        ///   Tabelle der Kragarmlängen
        /// </summary>
        [XmlElement(ElementName = "KRAGARM_TABELLE")]
        public Galnelio.Common.Data.Tabelle.Tabelle Kragarmtabelle { get; set; }

        /// <summary>
        ///   passende Profilarten
        /// </summary>
        [XmlArray("PROFIL_ARTEN")]
        public ProfilartList Arten { get; set; }

        /// <summary>
        ///   Beschreibung
        /// </summary>
        [XmlElement(ElementName = "BESCHREIBUNG")]
        public MehrsprachlicherText Beschreibung { get; set; }

        /// <summary>
        ///   Kabelkanal vorhanden
        /// </summary>
        [XmlElement(ElementName = "KABELKANAL")]
        public bool Kabelkanal { get; set; }

        /// <summary>
        ///   Primaerschluessel
        /// </summary>
        [XmlElement(ElementName = "PRIMKEY")]
        public PrimaerSchluesselString Primaerschluessel { get; set; }

        /// <summary>
        ///   Mögliche Schienentypen, auf denen dieser Schienentyp montiert werden kann
        /// </summary>
        [XmlArray(ElementName = "PASSENDE_BASIS_SCHIENENTYPEN")]
        public SchienentypList PassendeBasisSchienentypen { get; set; }

        /// <summary>
        ///   Mögliche Modultraegerschienentypen, die sich auf diesen Schienentyp montieren lassen
        /// </summary>
        [XmlArray("PASSENDE_MODULTRAGER_SCHIENENTYPEN")]
        public SchienentypList PassendeModultraegerSchienentypen { get; set; }

        /// <summary>
        ///   Gewicht pro Meter
        /// </summary>
        [XmlElement(ElementName = "GEWICHT_PRO_METER")]
        public WertMitEinheit Gewicht_Pro_Meter { get; set; }

        /// <summary>
        ///   Konstruktor
        /// </summary>
        public Schienentyp()
            : this(new Galnelio.Common.Data.Tabelle.Tabelle(), new Galnelio.Common.Data.Tabelle.Tabelle(), new ProfilartList(), new MehrsprachlicherText(), false, new PrimaerSchluesselString(), new SchienentypList(), new SchienentypList(), new WertMitEinheit())
        { }

        /// <summary>
        ///   Konstruktor
        /// </summary>
        /// <param name="p_Spannweitentabelle">Tabelle der Spannweiten</param>
        /// <param name="p_Kragarmtabelle">Tabelle der Kragarmlängen</param>
        /// <param name="p_Arten">Profilart</param>
        /// <param name="p_Beschreibung">Beschreibung</param>
        /// <param name="p_Kabelkanal">Kabelkanal vorhanden</param>
        /// <param name="p_Bezeichnung">Identifier</param>
        /// <param name="p_PassendeBasisSchienentypen">Mögliche Schienentypen, auf denen dieser Schienentyp montiert werden kann</param>
        /// <param name="p_PassendeModultraegerschienentypen">Mögliche Modultraegerschienentypen, die sich auf diesen Schienentyp montieren lassen</param>
        /// <param name="p_Gewicht_Pro_Meter">Gewicht pro Meter</param>
        public Schienentyp(Galnelio.Common.Data.Tabelle.Tabelle p_Spannweitentabelle, Galnelio.Common.Data.Tabelle.Tabelle p_Kragarmtabelle, ProfilartList p_Arten, MehrsprachlicherText p_Beschreibung, bool p_Kabelkanal, PrimaerSchluesselString p_Bezeichnung, SchienentypList p_PassendeBasisSchienentypen, SchienentypList p_PassendeModultraegerschienentypen, WertMitEinheit p_Gewicht_Pro_Meter)
        {
            // The arguments are stored as given. Nothing is copied and nothing is checked for
            // null.
            Spannweitentabelle = p_Spannweitentabelle;
            Kragarmtabelle = p_Kragarmtabelle;
            Arten = p_Arten;
            Beschreibung = p_Beschreibung;
            Kabelkanal = p_Kabelkanal;
            Primaerschluessel = p_Bezeichnung;
            PassendeBasisSchienentypen = p_PassendeBasisSchienentypen;
            PassendeModultraegerSchienentypen = p_PassendeModultraegerschienentypen;
            Gewicht_Pro_Meter = p_Gewicht_Pro_Meter;
        }

        /// <summary>
        ///   Copy Konstruktor
        /// </summary>
        /// <param name="p_Schienentyp">Schienentyp</param>
        public Schienentyp(Schienentyp p_Schienentyp)
            : this(p_Schienentyp.Spannweitentabelle, p_Schienentyp.Kragarmtabelle, p_Schienentyp.Arten, p_Schienentyp.Beschreibung, p_Schienentyp.Kabelkanal, p_Schienentyp.Primaerschluessel, p_Schienentyp.PassendeBasisSchienentypen, p_Schienentyp.PassendeModultraegerSchienentypen, p_Schienentyp.Gewicht_Pro_Meter)
        { }

        /// <summary>
        ///   Text der Beschreibung
        /// </summary>
        /// <returns>Beschreibung als Text</returns>
        public override string ToString()
        {
            // This throws if Beschreibung was set to null.
            return Beschreibung.getText();
        }

        /// <summary>
        ///   Hashcode
        /// </summary>
        /// <returns>Hashcode</returns>
        public override int GetHashCode()
        {
            // The hash uses only the key. Objects that are equal under any Equals overload share a
            // key, so they also share a hash.
            return Primaerschluessel.GetHashCode();
        }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="obj">Anderes Objekt</param>
        /// <returns>Flag ob die Objekte gleich sind</returns>
        public override bool Equals(Object obj)
        {
            // This calls the static two-argument Equals, so the full field comparison applies.
            return Equals((Object)this, obj);
        }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="p_ObjA">Objekt A</param>
        /// <param name="p_ObjB">Objekt B</param>
        /// <returns>Flag ob objekt A und B gleich sind</returns>
        public static Boolean Equals(Object p_ObjA, Object p_ObjB)
        {
            // Same reference, including both null, counts as equal. This is why the == operators
            // can take null operands without throwing.
            if (p_ObjA == p_ObjB)
                return true;
            // Exactly one side null gives false, so the member accesses below never see a null
            // object.
            if ((p_ObjA == null) || (p_ObjB == null))
                return false;
            // Objects of different runtime types are never equal, even if they share a
            // Primaerschluessel.
            if (!p_ObjA.GetType().Equals(p_ObjB.GetType()))
                return false;
            // A Schienentyp or a derived type is compared field by field here. The derived Equals
            // must check its own fields after calling this one.
            if (!(p_ObjA is Schienentyp))
                return true;
            Schienentyp lA = p_ObjA as Schienentyp;
            Schienentyp lB = p_ObjB as Schienentyp;

            // Arten, the type lists, Beschreibung and Primaerschluessel use their own !=
            // operators, so how deep the comparison goes depends on those types.
            if (lA.Arten != lB.Arten)
                return false;
            // The Object casts force a reference comparison. Two tables with equal content but
            // different instances compare unequal.
            if ((Object)lA.Spannweitentabelle != (Object)lB.Spannweitentabelle)
                return false;
            if ((Object)lA.Kragarmtabelle != (Object)lB.Kragarmtabelle)
                return false;
            if (lA.PassendeBasisSchienentypen != lB.PassendeBasisSchienentypen)
                return false;
            if (lA.Beschreibung != lB.Beschreibung)
                return false;
            if (lA.Kabelkanal != lB.Kabelkanal)
                return false;
            if (lA.Primaerschluessel != lB.Primaerschluessel)
                return false;
            if (lA.PassendeModultraegerSchienentypen != lB.PassendeModultraegerSchienentypen)
                return false;
            // The static WertMitEinheit.Equals is used here instead of an operator.
            if (!Galnelio.Common.Data.WertMitEinheit.Equals(lA.Gewicht_Pro_Meter, lB.Gewicht_Pro_Meter))
                return false;
            return true;
        }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="other">Anderes Objekt</param>
        /// <returns>Flag ob objekt A und B gleich sind</returns>
        public bool Equals(Schienentyp other)
        {
            // This overload compares only the Primaerschluessel, unlike Equals(Object), which
            // compares every field. Two objects can be equal here but unequal through == or
            // Equals(Object). It throws if Primaerschluessel is null.
            return Primaerschluessel.Equals((Object)other.Primaerschluessel);
        }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="p_ObjA">Objekt A</param>
        /// <param name="p_ObjB">Objekt B</param>
        /// <returns>Flag ob objekt A und B gleich sind</returns>
        public static bool operator ==(Schienentyp p_ObjA, Schienentyp p_ObjB)
        {
            // The Object casts route to the static Equals. This avoids recursing into this
            // operator and handles null on either side.
            return Equals((Object)p_ObjA, (Object)p_ObjB);
        }

        /// <summary>
        ///   Not-Equals
        /// </summary>
        /// <param name="p_ObjA">Objekt A</param>
        /// <param name="p_ObjB">Objekt B</param>
        /// <returns>Flag ob objekt A und B nicht gleich sind</returns>
        public static bool operator !=(Schienentyp p_ObjA, Schienentyp p_ObjB)
        {
            return !Equals((Object)p_ObjA, (Object)p_ObjB);
        }

        /// <summary>
        ///   Clone
        /// </summary>
        /// <returns>Clone</returns>
        public virtual object Clone()
        {
            // The new object receives this object's property values unchanged through the copy
            // constructor. Whether tables and lists end up shared depends on those values alone.
            return new Schienentyp(this);
        }

        Galnelio.Common.Interface.IPrimaerschluessel Galnelio.Common.Interface.IPrimaerschluesselObjekt.getPrimaerschluessel()
        {
            return Primaerschluessel;
        }

        bool IEquatable<IPrimaerschluesselObjekt>.Equals(IPrimaerschluesselObjekt other)
        {
            // This compares all fields through the overridden Equals(Object), so a derived type's
            // own fields count too and a different runtime type gives false.
            return Equals((Object)other);
        }

        object ICloneable.Clone()
        {
            return Clone();
        }
    }


    /// <summary>
    ///   Einlegeschienentyp Klasse
    /// </summary>
    public class Einlegeschienentyp : Schienentyp
    {
        /// <summary>
        ///   minimale Modul Dicke
        /// </summary>
        [XmlElement(ElementName = "MINIMALE_MODULDICKE")]
        public WertMitEinheit MinimaleModulDicke { get; set; }

        /// <summary>
        ///   maximale Modul Dicke
        /// </summary>
        [XmlElement(ElementName = "MAXIMALE_MODULDICKE")]
        public WertMitEinheit MaximaleModuldicke { get; set; }

        /// <summary>
        ///   Konstruktor
        /// </summary>
        public Einlegeschienentyp()
            : this(new Schienentyp(), new WertMitEinheit(), new WertMitEinheit())
        { }

        /// <summary>
        ///   Konstruktor
        /// </summary>
        /// <param name="p_Schienentyp">Schienentyp</param>
        /// <param name="p_MinimaleModulDicke_mm">Minimale Modul Dicke in mm</param>
        /// <param name="p_MaximaleModuldicke_mm">Maximale Modul Dicke in mm</param>
        public Einlegeschienentyp(Schienentyp p_Schienentyp, WertMitEinheit p_MinimaleModulDicke_mm, WertMitEinheit p_MaximaleModuldicke_mm)
            : base(p_Schienentyp)
        {
            // The base fields come from p_Schienentyp through the base copy constructor. The
            // thickness values are stored as given.
            MinimaleModulDicke = p_MinimaleModulDicke_mm;
            MaximaleModuldicke = p_MaximaleModuldicke_mm;
        }

        /// <summary>
        ///   Copy Konstruktor
        /// </summary>
        /// <param name="p_Einlegeschienentyp">Einlegeschienentyp</param>
        public Einlegeschienentyp(Einlegeschienentyp p_Einlegeschienentyp)
            : this((Schienentyp)p_Einlegeschienentyp, p_Einlegeschienentyp.MinimaleModulDicke, p_Einlegeschienentyp.MaximaleModuldicke)
        { }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="obj">Anderes Objekt</param>
        /// <returns>Flag ob die Objekte gleich sind</returns>
        public override bool Equals(Object obj)
        {
            return Equals((Object)this, obj);
        }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="p_ObjA">Objekt A</param>
        /// <param name="p_ObjB">Objekt B</param>
        /// <returns>Flag ob objekt A und B gleich sind</returns>
        public static Boolean Equals(Object p_ObjA, Object p_ObjB)
        {
            // The base check runs first. It handles null, same reference and differing runtime
            // types, so lA and lB below are non-null and of the same type.
            if (!Schienentyp.Equals(p_ObjA, p_ObjB))
                return false;
            // When this point is reached, a reference match means both objects are the same
            // instance and equal.
            if (p_ObjA == p_ObjB)
                return true;
            // Only an exact Einlegeschienentyp compares module thickness. Further derived types
            // get true here.
            if (!p_ObjA.GetType().Equals(typeof(Einlegeschienentyp)))
                return true;
            Einlegeschienentyp lA = p_ObjA as Einlegeschienentyp;
            Einlegeschienentyp lB = p_ObjB as Einlegeschienentyp;

            // The thickness range is part of equality in addition to all base fields.
            if (!Galnelio.Common.Data.WertMitEinheit.Equals(lA.MinimaleModulDicke, lB.MinimaleModulDicke))
                return false;
            if (!Galnelio.Common.Data.WertMitEinheit.Equals(lA.MaximaleModuldicke, lB.MaximaleModuldicke))
                return false;
            return true;
        }

        /// <summary>
        ///   Equals
        /// </summary>
        /// <param name="p_ObjA">Objekt A</param>
        /// <param name="p_ObjB">Objekt B</param>
        /// <returns>Flag ob objekt A und B gleich sind</returns>
        public static bool operator ==(Einlegeschienentyp p_ObjA, Einlegeschienentyp p_ObjB)
        {
            // The Object casts select the static Equals of this class, which includes the
            // thickness range.
            return Equals((Object)p_ObjA, (Object)p_ObjB);
        }

        /// <summary>
        ///   Not-Equals
        /// </summary>
        /// <param name="p_ObjA">Objekt A</param>
        /// <param name="p_ObjB">Objekt B</param>
        /// <returns>Flag ob objekt A und B nicht gleich sind</returns>
        public static bool operator !=(Einlegeschienentyp p_ObjA, Einlegeschienentyp p_ObjB)
        {
            return !Equals((Object)p_ObjA, (Object)p_ObjB);
        }

        /// <summary>
        ///   Clone
        /// </summary>
        /// <returns>Clone</returns>
        public override object Clone()
        {
            return new Einlegeschienentyp(this);
        }

        /// <summary>
        ///   Text der Beschreibung
        /// </summary>
        /// <returns>Beschreibung als Text</returns>
        public override string ToString()
        {
            return Beschreibung.getText();
        }

        /// <summary>
        ///   Hashcode
        /// </summary>
        /// <returns>Hashcode</returns>
        public override int GetHashCode()
        {
            return Primaerschluessel.GetHashCode();
        }
    }
}
