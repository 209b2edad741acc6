using System;
using System.Xml.Serialization;
using Galnelio.Typ;

namespace Galnelio.Artikel.WR.Data {
    /// <summary>
    /// Symbolklasse Verluste (Beschreibung)
    /// </summary>
    [Serializable]
    public class Verluste : IEquatable<Verluste>, ICloneable {
        
        #region CTor

        /// <summary>
        /// CTor von Symolklasse Verluste.
        /// </summary>
        public Verluste() {
            // All three values stay null until they are set or read from the XML.
            ;
        }

        /// <summary>
        /// CTor von Symolklasse Verluste.
        /// </summary>		
        public Verluste(Common.Data.WertMitEinheit p_Eigenverbrauch, Common.Data.WertMitEinheit p_Standby, Common.Data.WertMitEinheit p_EinspeisungAb) {
            // A null argument leaves its property null; no default value object is created.
            if (p_Eigenverbrauch != null) {
                // The argument object itself is stored here, not a Copy of it.
                this.Eigenverbrauch = p_Eigenverbrauch;
            }
            if (p_Standby != null) {
                this.Standby = p_Standby;
            }
            if (p_EinspeisungAb != null) {
                this.EinspeisungAb = p_EinspeisungAb;
            }
        }

        /// <summary>
        /// CCtorTor von Symolklasse Verluste.
        /// </summary>
        /// <param name="p_Verluste">Verluste</param>
        public Verluste(Verluste p_Verluste) {
            // A null source gives an instance with all three values null.
            if (p_Verluste != null) {
                // Each value is taken over from the source object as it is, without calling Copy.
                if (p_Verluste.Eigenverbrauch != null) {
                    this.Eigenverbrauch = p_Verluste.Eigenverbrauch;
                }
                if (p_Verluste.Standby != null) {
                    this.Standby = p_Verluste.Standby;
                }
                if (p_Verluste.EinspeisungAb != null) {
                    this.EinspeisungAb = p_Verluste.EinspeisungAb;
                }
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Eigenverbraucht 
        /// </summary>
        [XmlElement(ElementName="EIGENVERBAUCH")]
        public Common.Data.WertMitEinheit Eigenverbrauch { get; set; }

        /// <summary>
        /// Standby 
        /// </summary>
        [XmlElement(ElementName="STANDBY")]
        public Common.Data.WertMitEinheit Standby { get; set; }

        /// <summary>
        /// Einspeisung ab 
        /// </summary>
        [XmlElement(ElementName="EINSPEIUNG_AB")]
        public Common.Data.WertMitEinheit EinspeisungAb { get; set; }

        #endregion

        #region Methoden

        /// <summary>
        /// Copy
        /// </summary>
        /// <returns>Verluste - Kopie von Verluste</returns>
        public Verluste Copy() {
            // The copy holds the same value objects as this instance, so it compares equal to it.
            return new Verluste(this);
        }

        /// <summary>
        /// Überprüfung auf Identität von Objekt A und Objekt B.
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn Objekte identisch sind ansonsten false.</returns>
        public static bool Equals(Verluste p_ObjA, Verluste p_ObjB) {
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
                // The three values are checked in order with the != of WertMitEinheit; the first
                // difference returns false.
                if (p_ObjA.Eigenverbrauch != p_ObjB.Eigenverbrauch) {
                    return false;
                }
                if (p_ObjA.Standby != p_ObjB.Standby) {
                    return false;
                }
                if (p_ObjA.EinspeisungAb != p_ObjB.EinspeisungAb) {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Überprüfung auf Identität auf == zwischen 2 Verluste
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn alle Objekte identisch sind ansonsten false.</returns>
        public static bool operator ==(Verluste p_ObjA, Verluste p_ObjB) {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität auf != zwischen 2 Verluste
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn irgendwo nicht identisch ansonsten false.</returns>
        public static bool operator !=(Verluste p_ObjA, Verluste p_ObjB) {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="obj">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public override bool Equals(Object obj) {
            // Objects of other types become null through the as cast and compare unequal.
            return Equals(this, obj as Verluste);
        }

        /// <summary>
        /// Gibt den von der aktuellen Object-Instanz generierten Hashcode zurück.
        /// </summary>
        public override int GetHashCode() {
            return ((object)Eigenverbrauch == null) ? 0 : Eigenverbrauch.GetHashCode();
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="other">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public bool Equals(Verluste other) {
            // IEquatable entry point; it uses the same static comparison as the operators.
            return Equals(this, other);
        }
        #endregion

        #region Interface
        /// <summary>
        /// Klonen
        /// </summary>
        public object Clone() {
            // Returns Copy as object for ICloneable; callers have to cast back to Verluste.
            return Copy();
        }
        #endregion
    }
}
