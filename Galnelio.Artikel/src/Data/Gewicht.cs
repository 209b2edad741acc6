using System;
using System.Xml.Serialization;

namespace Galnelio.Artikel.Data {
    /// <summary>
    /// Symbolklasse Gewicht (Beschreibung)
    /// </summary>
    [Serializable]
    public class Gewicht {

        #region CTor

        /// <summary>
        /// CTor von Symolklasse Gewicht.
        /// </summary>
        public Gewicht() {
            // The default instance holds an empty value object instead of null, so Wert can be
            // read straight after construction or deserialization.
            this.Wert = new Common.Data.WertMitEinheit();
        }

        /// <summary>
        /// CTor von Symolklasse Gewicht.
        /// </summary>		
        public Gewicht(Common.Data.WertMitEinheit p_Wert) {
            // A null argument leaves Wert null, unlike the parameterless constructor.
            if (p_Wert != null) {
                // The value is copied, so later changes to the caller's object do not reach this
                // weight.
                this.Wert = (Common.Data.WertMitEinheit)p_Wert.Copy();
            }
        }

        /// <summary>
        /// CCtorTor von Symolklasse Gewicht.
        /// </summary>
        /// <param name="p_Gewicht">Gewicht</param>
        public Gewicht(Gewicht p_Gewicht) {
            // A null source, or a source without a value, gives a weight with Wert null.
            if (p_Gewicht != null && p_Gewicht.Wert != null) {
                this.Wert = (Common.Data.WertMitEinheit)p_Gewicht.Wert.Copy();
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Wert 
        /// </summary>
        [XmlElement(ElementName="SPEZIFISCH")]
        public Common.Data.WertMitEinheit Wert { get; set; }

        #endregion

        #region Methoden

        /// <summary>
        /// Copy
        /// </summary>
        /// <returns>Gewicht - Kopie von Gewicht</returns>
        public Gewicht Copy() {
            // Deep copy through the copy constructor; the new instance does not share its value
            // object with this one.
            return new Gewicht(this);
        }

        /// <summary>
        /// Überprüfung auf Identität von Objekt A und Objekt B.
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn Objekte identisch sind ansonsten false.</returns>
        public static bool Equals(Gewicht p_ObjA, Gewicht p_ObjB) {
            // Two nulls are equal; the object casts keep the overloaded == out of these null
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
                // The values are compared with the != of WertMitEinheit, so the result rests on
                // how that type defines equality.
                if (p_ObjA.Wert != p_ObjB.Wert) {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Überprüfung auf Identität auf == zwischen 2 Gewicht
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn alle Objekte identisch sind ansonsten false.</returns>
        public static bool operator ==(Gewicht p_ObjA, Gewicht p_ObjB) {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität auf != zwischen 2 Gewicht
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn irgendwo nicht identisch ansonsten false.</returns>
        public static bool operator !=(Gewicht p_ObjA, Gewicht p_ObjB) {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="obj">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public override bool Equals(Object obj) {
            // Objects of other types become null through the as cast and then compare unequal.
            return Equals(this, obj as Gewicht);
        }

        /// <summary>
        /// Gibt den von der aktuellen Object-Instanz generierten Hashcode zurück.
        /// </summary>
        public override int GetHashCode() {
            return base.GetHashCode();
        }

        #endregion
    }
}
