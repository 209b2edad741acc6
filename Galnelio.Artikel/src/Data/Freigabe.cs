using System;
using System.Xml.Serialization;

namespace Galnelio.Artikel.Data {
    /// <summary>
    /// Symbolklasse Freigabe (Beschreibung)
    /// </summary>
    [Serializable]
    [XmlRoot(ElementName="FREIGABE")]
    public class Freigabe {

        #region CTor

        /// <summary>
        /// CTor von Symolklasse Freigabe.
        /// </summary>
        public Freigabe() {
            // A new release starts as not released with an empty blocked list, never with a null
            // list.
            this.Freigegeben = false;
            this.GesperrteArtikel = new ArtikelnummerList();
        }

        /// <summary>
        /// CTor von Symolklasse Freigabe.
        /// </summary>		
        public Freigabe(bool p_Freigegeben, ArtikelnummerList p_GesperrteArtikel) {

            // The release flag is taken over as given, whatever the blocked list holds.
            this.Freigegeben = p_Freigegeben;

            // A null list leaves GesperrteArtikel null, unlike the parameterless constructor,
            // which creates an empty list.
            if (p_GesperrteArtikel != null) {
                // The list is cloned so that adding or removing article numbers in the caller's
                // list does not change this release.
                this.GesperrteArtikel = (ArtikelnummerList)p_GesperrteArtikel.Clone();
            }
        }

        /// <summary>
        /// CCtorTor von Symolklasse Freigabe.
        /// </summary>
        /// <param name="p_Freigabe">Freigabe</param>
        public Freigabe(Freigabe p_Freigabe) {
            // A null source leaves Freigegeben false and GesperrteArtikel null.
            if (p_Freigabe != null) {

                this.Freigegeben = p_Freigabe.Freigegeben;

                if (p_Freigabe.GesperrteArtikel != null) {
                    // The blocked list is cloned, so the copy and the source can be changed
                    // independently.
                    this.GesperrteArtikel = (ArtikelnummerList)p_Freigabe.GesperrteArtikel.Clone();
                }
            }
        }
        #endregion

        #region Properties

        /// <summary>
        /// Freigegeben 
        /// </summary>
        [XmlAttribute(AttributeName="Wert")]
        public bool Freigegeben { get; set; }

        /// <summary>
        /// Gesperrte 
        /// </summary>
        [XmlElement(ElementName="GESPERRTE")]
        public ArtikelnummerList GesperrteArtikel { get; set; }

        #endregion

        #region Methoden

        /// <summary>
        /// Copy
        /// </summary>
        /// <returns>Freigabe - Kopie von Freigabe</returns>
        public Freigabe Copy() {
            // Copy keeps the flag and a cloned blocked list, so it compares equal to the source
            // through the list comparison below.
            return new Freigabe(this);
        }

        /// <summary>
        /// Überprüfung auf Identität von Objekt A und Objekt B.
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn Objekte identisch sind ansonsten false.</returns>
        public static bool Equals(Freigabe p_ObjA, Freigabe p_ObjB) {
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
                // The flag is compared first; a difference there ends the check without looking at
                // the lists.
                if (p_ObjA.Freigegeben != p_ObjB.Freigegeben) {
                    return false;
                }
                // The blocked lists are compared with the != of ArtikelnummerList, so whether two
                // lists with the same numbers count as equal depends on that type.
                if (p_ObjA.GesperrteArtikel != p_ObjB.GesperrteArtikel) {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Überprüfung auf Identität auf == zwischen 2 Freigabe
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn alle Objekte identisch sind ansonsten false.</returns>
        public static bool operator ==(Freigabe p_ObjA, Freigabe p_ObjB) {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität auf != zwischen 2 Freigabe
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn irgendwo nicht identisch ansonsten false.</returns>
        public static bool operator !=(Freigabe p_ObjA, Freigabe p_ObjB) {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="obj">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public override bool Equals(Object obj) {
            // A non-Freigabe argument becomes null through the as cast and compares unequal.
            return Equals(this, obj as Freigabe);
        }

        /// <summary>
        /// Gibt den von der aktuellen Object-Instanz generierten Hashcode zurück.
        /// </summary>
        public override int GetHashCode() {
            return Freigegeben.GetHashCode();
        }

        #endregion
    }
}
