using System;
using System.Globalization;
using System.Xml.Serialization;
using Galnelio.Typ;

namespace Galnelio.Artikel.Data {
    /// <summary>
    /// Artikelart
    /// </summary>
    [Serializable]
    public class Artikelgruppe {

        #region Schluessel

        /// <summary>
        /// Static fields are shared by all instances, so setting a culture affects every article
        /// group at once.
        /// </summary>
        private static CultureInfo s_DefaultCult;
        private static CultureInfo s_CurrentCult;

        #endregion
        #region CTor

        /// <summary>
        /// CTor von Symolklasse Artikelgruppe.
        /// </summary>
        public Artikelgruppe() {
            // The default group holds an empty text object instead of null, so Gettext can be
            // called straight away.
            GruppenName = new Common.Data.MehrsprachlicherText();
            // Without further data a new group is a PV module group.
            Gruppe = ArtikelGruppe.PVMODUL;
        }

        /// <summary>
        /// CTor von Symolklasse Artikelgruppe.
        /// </summary>
        public Artikelgruppe(Common.Data.MehrsprachlicherText p_GruppenName, ArtikelGruppe p_Gruppe) {
            // A null name leaves GruppenName null, and Gettext would then throw.
            if (p_GruppenName != null) {
                // The name object is stored as passed, not copied, so later changes to it are seen
                // by this group.
                GruppenName = p_GruppenName;
            }
            if (p_Gruppe != null) {
                // Unlike the name, the group type is copied.
                Gruppe = (ArtikelGruppe)p_Gruppe.Copy();
            }
        }

        /// <summary>
        /// CCtorTor von Symolklasse Artikelgruppe.
        /// </summary>
        /// <param name="p_Artikelgruppe">Artikelgruppe</param>
        public Artikelgruppe(Artikelgruppe p_Artikelgruppe) {
            // A null source leaves both properties null, unlike the parameterless constructor.
            if (p_Artikelgruppe != null) {
                if (p_Artikelgruppe.GruppenName != null) {
                    // The name object is taken over from the source without copying, so the copy
                    // and the source share it.
                    GruppenName = p_Artikelgruppe.GruppenName;
                }
                if (p_Artikelgruppe.Gruppe != null) {
                    Gruppe = (ArtikelGruppe)p_Artikelgruppe.Gruppe.Copy();
                }
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gruppen Name 
        /// </summary>
        [XmlElement(ElementName="MEHRSPRACHIGERTEXT")]
        public Common.Data.MehrsprachlicherText GruppenName { get; set; }

        /// <summary>
        /// Gruppe 
        /// </summary>
        [XmlElement(ElementName="GRUPPENART")]
        public ArtikelGruppe Gruppe { get; set; }
        #endregion

        #region Methoden

        /// <summary>
        /// Copy
        /// </summary>
        /// <returns>Artikelgruppe - Kopie von Artikelgruppe</returns>
        public Artikelgruppe Copy() {
            // The copy gets its own group type but keeps the name object of this group.
            return new Artikelgruppe(this);
        }

        /// <summary>
        /// Überprüfung auf Identität von Objekt A und Objekt B.
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn Objekte identisch sind ansonsten false.</returns>
        public static bool Equals(Artikelgruppe p_ObjA, Artikelgruppe p_ObjB) {
            // Two nulls are equal; the object casts keep the overloaded operators out of the null
            // checks.
            if ((object)p_ObjA == null && (object)p_ObjB == null) {
                return true;
            } else {
                if ((object)p_ObjA == null) {
                    return false;
                }
                if ((object)p_ObjB == null) {
                    return false;
                }
                // The names are compared with the != of MehrsprachlicherText.
                if (p_ObjA.GruppenName != p_ObjB.GruppenName) {
                    return false;
                }
                // The group types are compared through Galnelio.Typ.Base.Equals on object, not
                // through an operator of ArtikelGruppe.
                if (!Galnelio.Typ.Base.Equals((object)p_ObjA.Gruppe, (object)p_ObjB.Gruppe)) {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Überprüfung auf Identität auf == zwischen 2 Artikelgruppe
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn alle Objekte identisch sind ansonsten false.</returns>
        public static bool operator ==(Artikelgruppe p_ObjA, Artikelgruppe p_ObjB) {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität auf != zwischen 2 Artikelgruppe
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn irgendwo nicht identisch ansonsten false.</returns>
        public static bool operator !=(Artikelgruppe p_ObjA, Artikelgruppe p_ObjB) {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="obj">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public override bool Equals(Object obj) {
            // A non-Artikelgruppe argument becomes null through the as cast and compares unequal.
            return Equals(this, obj as Artikelgruppe);
        }

        /// <summary>
        /// Setzt die Defaultkultur
        /// </summary>
        /// <param name="p_Cult">CultureInfo</param>
        public static void initDefaultCult(CultureInfo p_Cult) {
            // Sets the default culture for all article groups, because the field is static.
            s_DefaultCult = p_Cult;
        }

        /// <summary>
        /// Setzt die Kultur
        /// </summary>
        /// <param name="p_Cult">CultureInfo</param>
        public static void initCurrentCult(CultureInfo p_Cult) {
            // Sets the current culture for all article groups; the last call wins.
            s_CurrentCult = p_Cult;
        }
        /// <summary>
        /// Gibt den Text der Aktueller culture
        /// </summary>
        public string Gettext() {
            // Throws a NullReferenceException when GruppenName is null, which happens after a
            // constructor received a null name.
            return GruppenName.getText();
        }
        /// <summary>
        /// Gibt den von der aktuellen Object-Instanz generierten Hashcode zurück.
        /// </summary>
        public override int GetHashCode() {
            // Equal groups have equal group types, whose hash code follows their text key.
            return ((object)this.Gruppe == null) ? 0 : this.Gruppe.GetHashCode();
        }

        #endregion
    }
}
