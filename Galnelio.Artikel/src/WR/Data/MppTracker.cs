using System;
using System.Xml.Serialization;
using Galnelio.Typ;

namespace Galnelio.Artikel.WR.Data {
    /// <summary>
    /// Symbolklasse MppTracker (Beschreibung)
    /// </summary>
    [Serializable]
    public class MppTracker : IEquatable<MppTracker>, ICloneable {

        #region CTor

        /// <summary>
        /// CTor von Symolklasse MppTracker.
        /// </summary>
        public MppTracker() {
            // The count stays 0, both flags false and all values and the MPP range null until they
            // are set.
            ;
        }

        /// <summary>
        /// CTor von Symolklasse MppTracker.
        /// </summary>		
        public MppTracker(int p_AnschlussklemmenAnzahl, UMPPBereich p_MPPBereich, Common.Data.WertMitEinheit p_IMax, Common.Data.WertMitEinheit p_IMaxProASK, Common.Data.WertMitEinheit p_UMax, Common.Data.WertMitEinheit p_PMax, Common.Data.WertMitEinheit p_PMin, Common.Data.WertMitEinheit p_PBezugFuerLV, bool p_MussBeschaltenWerden, bool p_LeistungsgrenzenBeachten) {

            // The terminal count is taken as given; no range check is made, so 0 or a negative
            // number is stored.
            this.AnschlussklemmenAnzahl = p_AnschlussklemmenAnzahl;

            // Each reference argument is copied when present; a null argument leaves its property
            // null.
            if (p_MPPBereich != null) {
                this.MPPBereich = (UMPPBereich)p_MPPBereich.Copy();
            }
            if (p_IMax != null) {
                this.IMax = (Common.Data.WertMitEinheit)p_IMax.Copy();
            }
            if (p_IMaxProASK != null) {
                this.IMaxProASK = (Common.Data.WertMitEinheit)p_IMaxProASK.Copy();
            }
            if (p_UMax != null) {
                this.UMax = (Common.Data.WertMitEinheit)p_UMax.Copy();
            }
            if (p_PMax != null) {
                this.PMax = (Common.Data.WertMitEinheit)p_PMax.Copy();
            }
            if (p_PMin != null) {
                this.PMin = (Common.Data.WertMitEinheit)p_PMin.Copy();
            }
            if (p_PBezugFuerLV != null) {
                this.PBezugFuerLV = (Common.Data.WertMitEinheit)p_PBezugFuerLV.Copy();
            }

            // The two flags are set last; the order has no effect because no step reads another
            // property.
            this.MussBeschaltenWerden = p_MussBeschaltenWerden;

            this.LeistungsgrenzenBeachten = p_LeistungsgrenzenBeachten;
        }

        /// <summary>
        /// CCtorTor von Symolklasse MppTracker.
        /// </summary>
        /// <param name="p_MppTracker">MppTracker</param>
        public MppTracker(MppTracker p_MppTracker) {
            // A null source gives the same state as the parameterless constructor.
            if (p_MppTracker != null) {

                this.AnschlussklemmenAnzahl = p_MppTracker.AnschlussklemmenAnzahl;

                // The MPP range and every value are copied, so the new tracker shares no objects
                // with the source.
                if (p_MppTracker.MPPBereich != null) {
                    this.MPPBereich = (UMPPBereich)p_MppTracker.MPPBereich.Copy();
                }
                if (p_MppTracker.IMax != null) {
                    this.IMax = (Common.Data.WertMitEinheit)p_MppTracker.IMax.Copy();
                }
                if (p_MppTracker.IMaxProASK != null) {
                    this.IMaxProASK = (Common.Data.WertMitEinheit)p_MppTracker.IMaxProASK.Copy();
                }
                if (p_MppTracker.UMax != null) {
                    this.UMax = (Common.Data.WertMitEinheit)p_MppTracker.UMax.Copy();
                }
                if (p_MppTracker.PMax != null) {
                    this.PMax = (Common.Data.WertMitEinheit)p_MppTracker.PMax.Copy();
                }
                if (p_MppTracker.PMin != null) {
                    this.PMin = (Common.Data.WertMitEinheit)p_MppTracker.PMin.Copy();
                }
                if (p_MppTracker.PBezugFuerLV != null) {
                    this.PBezugFuerLV = (Common.Data.WertMitEinheit)p_MppTracker.PBezugFuerLV.Copy();
                }

                this.MussBeschaltenWerden = p_MppTracker.MussBeschaltenWerden;

                this.LeistungsgrenzenBeachten = p_MppTracker.LeistungsgrenzenBeachten;
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Anschlussklemmen Anzahl 
        /// </summary>
        [XmlElement(ElementName="ANSCHLUSSKLEMMEN_ANZAHL")]
        public int AnschlussklemmenAnzahl { get; set; }

        /// <summary>
        /// MPP Bereich 
        /// </summary>
        [XmlElement(ElementName="MPP_BEREICH")]
        public UMPPBereich MPPBereich { get; set; }

        /// <summary>
        /// I Max 
        /// </summary>
        [XmlElement(ElementName="I_MAX")]
        public Common.Data.WertMitEinheit IMax { get; set; }

        /// <summary>
        /// I Max Pro ASK 
        /// </summary>
        [XmlElement(ElementName="I_MAX_PRO_ASK")]
        public Common.Data.WertMitEinheit IMaxProASK { get; set; }

        /// <summary>
        /// U Max 
        /// </summary>
        [XmlElement(ElementName="U_MAX")]
        public Common.Data.WertMitEinheit UMax { get; set; }

        /// <summary>
        /// P Max 
        /// </summary>
        [XmlElement(ElementName="P_MAX")]
        public Common.Data.WertMitEinheit PMax { get; set; }

        /// <summary>
        /// P Min 
        /// </summary>
        [XmlElement(ElementName="P_MIN")]
        public Common.Data.WertMitEinheit PMin { get; set; }

        /// <summary>
        /// P Bezug Fuer LV 
        /// </summary>
        [XmlElement(ElementName="P_BEZUG_FUER_LV")]
        public Common.Data.WertMitEinheit PBezugFuerLV { get; set; }

        /// <summary>
        /// muss beschalten werden
        /// </summary>
        [XmlElement(ElementName="MUSS_BESCHALTEN_WERDEN")]
        public bool MussBeschaltenWerden { get; set; }

        /// <summary>
        /// leistungsgrenzen beachten
        /// </summary>
        [XmlElement(ElementName="LEISTUNGS_GRENZEN_BEACHTEN")]
        public bool LeistungsgrenzenBeachten { get; set; }
        #endregion

        #region Methoden

        /// <summary>
        /// Copy
        /// </summary>
        /// <returns>MppTracker - Kopie von MppTracker</returns>
        public MppTracker Copy() {
            // Deep copy; changes to the copy's value objects do not reach this tracker.
            return new MppTracker(this);
        }

        /// <summary>
        /// Überprüfung auf Identität von Objekt A und Objekt B.
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn Objekte identisch sind ansonsten false.</returns>
        public static bool Equals(MppTracker p_ObjA, MppTracker p_ObjB) {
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
                // All ten properties must match; the cheap integer count is checked first.
                if (p_ObjA.AnschlussklemmenAnzahl != p_ObjB.AnschlussklemmenAnzahl) {
                    return false;
                }
                // The range and values are compared with the != of their own types, so their
                // equality rules decide the result.
                if (p_ObjA.MPPBereich != p_ObjB.MPPBereich) {
                    return false;
                }
                if (p_ObjA.IMax != p_ObjB.IMax) {
                    return false;
                }
                if (p_ObjA.IMaxProASK != p_ObjB.IMaxProASK) {
                    return false;
                }
                if (p_ObjA.UMax != p_ObjB.UMax) {
                    return false;
                }
                if (p_ObjA.PMax != p_ObjB.PMax) {
                    return false;
                }
                if (p_ObjA.PMin != p_ObjB.PMin) {
                    return false;
                }
                if (p_ObjA.PBezugFuerLV != p_ObjB.PBezugFuerLV) {
                    return false;
                }
                // The two flags come last; both must match for the trackers to be equal.
                if (p_ObjA.MussBeschaltenWerden != p_ObjB.MussBeschaltenWerden) {
                    return false;
                }
                if (p_ObjA.LeistungsgrenzenBeachten != p_ObjB.LeistungsgrenzenBeachten) {
                    return false;
                }
                return true;
            }
        }

        /// <summary>
        /// Überprüfung auf Identität auf == zwischen 2 MppTracker
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn alle Objekte identisch sind ansonsten false.</returns>
        public static bool operator ==(MppTracker p_ObjA, MppTracker p_ObjB) {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität auf != zwischen 2 MppTracker
        /// </summary>
        /// <param name="p_ObjA">1. Objekt</param>
        /// <param name="p_ObjB">2. Objekt</param>
        /// <returns>bool - true wenn irgendwo nicht identisch ansonsten false.</returns>
        public static bool operator !=(MppTracker p_ObjA, MppTracker p_ObjB) {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="obj">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public override bool Equals(Object obj) {
            // A non-MppTracker argument becomes null through the as cast and compares unequal.
            return Equals(this, obj as MppTracker);
        }

        /// <summary>
        /// Gibt den von der aktuellen Object-Instanz generierten Hashcode zurück.
        /// </summary>
        public override int GetHashCode() {
            return unchecked((this.AnschlussklemmenAnzahl * 4) ^ (this.MussBeschaltenWerden ? 2 : 0) ^ (this.LeistungsgrenzenBeachten ? 1 : 0));
        }

        /// <summary>
        /// Überprüfung auf Identität von mir und einem anderen Objekt.
        /// </summary>
        /// <param name="other">anderes Objekt</param>
        /// <returns>Rückgabewert ist true wenn beide Objekte identisch sind ansonstem false.</returns>
        public bool Equals(MppTracker other) {
            // IEquatable entry point; it uses the same static comparison as the operators.
            return Equals(this, other);
        }
        #endregion

        #region Interface
        /// <summary>
        /// Klonen
        /// </summary>
        public object Clone() {
            // Returns Copy as object for ICloneable; callers have to cast back.
            return Copy();
        }
        #endregion
    }
}
