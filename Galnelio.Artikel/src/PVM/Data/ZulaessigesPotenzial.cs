using System;
using System.Xml.Serialization;

namespace Galnelio.Artikel.PVM.Data {
    /// <summary>
    /// Symbolklasse ZulaessigesPotenzial (Beschreibung)
    /// </summary>
    [Serializable]
    public class ZulaessigesPotenzial : IEquatable<ZulaessigesPotenzial>, ICloneable, IComparable {

        #region CTor

        /// <summary>
        /// CTor von Symolklasse ZulaessigesPotenzial.
        /// </summary>
        public ZulaessigesPotenzial() {
            // All four flags keep their default of false, so a new instance permits no potential
            // until the properties or the XML set them.
            ;
        }

        /// <summary>
        /// CTor von Symolklasse ZulaessigesPotenzial.
        /// </summary>
        public ZulaessigesPotenzial(bool p_PotentialPositivZulaessig, bool p_PotentialNegativZulaessig, bool p_PotentialWechselndZulaessig, bool p_PotentialWechselndBisPDCWRZulaessig) {
            // The four flags are independent; any mix, including all true or all false, is
            // accepted as given.
            PotentialPositivZulaessig = p_PotentialPositivZulaessig;
            PotentialNegativZulaessig = p_PotentialNegativZulaessig;
            PotentialWechselndZulaessig = p_PotentialWechselndZulaessig;
            PotentialWechselndBisPDCWRZulaessig = p_PotentialWechselndBisPDCWRZulaessig;
        }

        /// <summary>
        /// CCtorTor von Symolklasse ZulaessigesPotenzial.
        /// </summary>
        /// <param name="p_ZulaessigesPotenzial">ZulaessigesPotenzial</param>
        public ZulaessigesPotenzial(ZulaessigesPotenzial p_ZulaessigesPotenzial) {
            // A null source leaves every flag false, so copying null gives the same state as the
            // parameterless constructor.
            if (p_ZulaessigesPotenzial != null) {
                PotentialPositivZulaessig = p_ZulaessigesPotenzial.PotentialPositivZulaessig;
                PotentialNegativZulaessig = p_ZulaessigesPotenzial.PotentialNegativZulaessig;
                PotentialWechselndZulaessig = p_ZulaessigesPotenzial.PotentialWechselndZulaessig;
                PotentialWechselndBisPDCWRZulaessig = p_ZulaessigesPotenzial.PotentialWechselndBisPDCWRZulaessig;
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Potential positiv zulässig
        /// </summary>
        [XmlElement(ElementName="POSITIV")]
        public bool PotentialPositivZulaessig { get; set; }

        /// <summary>
        /// Potential negativ zulässig
        /// </summary>
        [XmlElement(ElementName="NEGATIV")]
        public bool PotentialNegativZulaessig { get; set; }

        /// <summary>
        /// Potential wechselnd zulässig
        /// </summary>
        [XmlElement(ElementName="WECHSELND")]
        public bool PotentialWechselndZulaessig { get; set; }

        /// <summary>
        /// Potential wechselnd bis PDCWR zulässig
        /// </summary>
        [XmlElement(ElementName="WECHSELND_BIS_PDCWR")]
        public bool PotentialWechselndBisPDCWRZulaessig { get; set; }

        #endregion

        #region Methoden

        /// <summary>
        /// Copy
        /// </summary>
        /// <returns>ZulaessigesPotenzial - Kopie von ZulaessigesPotenzial</returns>
        public ZulaessigesPotenzial Copy() {
            
            // The copy constructor takes over all four flags, so Copy and Clone compare equal to
            // the source.
            return new ZulaessigesPotenzial(this);
        }

        /// <summary>
        /// Überprüfung auf Identität von Objekt A und Objekt B.
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn Objekte identisch sind ansonsten false.</returns>
        public static bool Equals(ZulaessigesPotenzial p_ObjA, ZulaessigesPotenzial p_ObjB) {
            // Two nulls count as equal, so the == operator can be used against null without a
            // separate reference check.
            if ((object)p_ObjA == null && (object)p_ObjB == null) {
                return true;
            } else {
                // The casts to object keep these null checks from calling the overloaded == and
                // recursing back into this method.
                if ((object)p_ObjA == null) {
                    return false;
                }
                if ((object)p_ObjB == null) {
                    return false;
                }
                // All four flags must match; the first difference ends the comparison with false.
                if (p_ObjA.PotentialPositivZulaessig != p_ObjB.PotentialPositivZulaessig) {
                    return false;
                }
                if (p_ObjA.PotentialNegativZulaessig != p_ObjB.PotentialNegativZulaessig) {
                    return false;
                }
                if (p_ObjA.PotentialWechselndZulaessig != p_ObjB.PotentialWechselndZulaessig) {
                    return false;
                }
                if (p_ObjA.PotentialWechselndBisPDCWRZulaessig != p_ObjB.PotentialWechselndBisPDCWRZulaessig) {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// Überprüfung auf Identität auf == zwischen 2 ZulaessigesPotenzial
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn alle Objekte identisch sind ansonsten false.</returns>
        public static bool operator ==(ZulaessigesPotenzial p_ObjA, ZulaessigesPotenzial p_ObjB) {
            // Value comparison: two separate instances with the same four flags compare equal
            // here.
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität auf != zwischen 2 ZulaessigesPotenzial
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn irgendwo nicht identisch ansonsten false.</returns>
        public static bool operator !=(ZulaessigesPotenzial p_ObjA, ZulaessigesPotenzial p_ObjB) {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="obj">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public override bool Equals(Object obj) {
            // The as cast turns an object of another type into null, so it compares unequal to a
            // non-null instance.
            return Equals(this, obj as ZulaessigesPotenzial);
        }

        /// <summary>
        /// Gibt den von der aktuellen Object-Instanz generierten Hashcode zurück.
        /// </summary>
        public override int GetHashCode() {
            return ( PotentialPositivZulaessig ? 1 : 0 ) | ( PotentialNegativZulaessig ? 2 : 0 ) | ( PotentialWechselndZulaessig ? 4 : 0 ) | ( PotentialWechselndBisPDCWRZulaessig ? 8 : 0 );
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="other">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public bool Equals(ZulaessigesPotenzial other) {
            // IEquatable entry point; it uses the same static comparison as the operators.
            return Equals(this, other);
        }
        #endregion

        #region Interface
        /// <summary>
        /// Klonen
        /// </summary>
        public object Clone() {
            // Returns the result of Copy as object to meet ICloneable; callers have to cast back.
            return Copy();
        }
        #endregion
        #region Interface IComparable

        /// <summary>
        /// Vergleicht aktuelles Objekt mit übergebenemn Parameter.
        /// </summary>
        /// <param name="obj">Aktuelles oder anderes Objekt</param>
        /// <returns>
        /// 0 wenn Objekte gleich sind
        /// 1 wenn das aktuelle Objekt größer ist wie das übergebene
        /// -1 wenn das aktuelle Objekt kleiner ist wie das übergebene
        /// </returns>
        public int CompareTo(object obj) {
            // Anything that is not a ZulaessigesPotenzial, including null, sorts before this
            // instance.
            if (obj as ZulaessigesPotenzial == null) return -1;
            // Object.Equals reaches the overridden Equals, so equal flag values give 0.
            if (Object.Equals(this, obj)) return 0;
            // Among unequal instances the flags are compared in turn, negative flag first, with
            // false before true. Example: this has NEGATIV true, the other false, result 1.
            ZulaessigesPotenzial other = (ZulaessigesPotenzial)obj;
            int result = PotentialNegativZulaessig.CompareTo(other.PotentialNegativZulaessig);
            if (result == 0) result = PotentialPositivZulaessig.CompareTo(other.PotentialPositivZulaessig);
            if (result == 0) result = PotentialWechselndZulaessig.CompareTo(other.PotentialWechselndZulaessig);
            if (result == 0) result = PotentialWechselndBisPDCWRZulaessig.CompareTo(other.PotentialWechselndBisPDCWRZulaessig);
            return result;
        }

        #endregion
    }
}
