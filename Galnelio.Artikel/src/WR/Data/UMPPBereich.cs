using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;

namespace Galnelio.Artikel.WR.Data
{
    /// <summary>
    /// Beschreibt den UMPP-Bereich.
    /// </summary>
    [Serializable]
    public class UMPPBereich : ICloneable, IEquatable<UMPPBereich>
    {
        #region Member
        /// <summary>
        /// Minimaler UMPP
        /// </summary>
        [XmlElement(ElementName = "UMPP_MIN")]
        public WertMitEinheit UmppMin { get; set; }

        /// <summary>
        /// Maximaler UMPP
        /// </summary>
        [XmlElement(ElementName = "UMPP_MAX")]
        public WertMitEinheit UmppMax { get; set; }

        #endregion

        #region Konstruktoren

        /// <summary>
        /// Ctor.
        /// </summary>
        public UMPPBereich()
        {
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_UmppMin">UMPP Minimum</param>
        /// <param name="p_UmppMax">UMPP Maximum</param>
        public UMPPBereich(WertMitEinheit p_UmppMin, WertMitEinheit p_UmppMax)
        {
            // Null arguments leave the property null instead of storing a shared reference; other
            // values are copied so the new range does not change when the caller's object does.
            if (p_UmppMin != null)
                UmppMin = p_UmppMin.Copy();
            if (p_UmppMax != null)
                UmppMax = p_UmppMax.Copy();
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="p_MPPBereich">Quellobjekt</param>
        public UMPPBereich(UMPPBereich p_MPPBereich)
        {
            // A null source yields an empty range with both limits null.
            if (p_MPPBereich != null)
            {
                if (p_MPPBereich.UmppMin != null)
                    UmppMin = p_MPPBereich.UmppMin.Copy();

                if (p_MPPBereich.UmppMax != null)
                    UmppMax = p_MPPBereich.UmppMax.Copy();
            }
        }

        #endregion

        #region Methoden, Funktionen

        /// <summary>
        /// Kopiert das Objekt
        /// </summary>
        /// <returns>Kopie des Objektes</returns>
        public UMPPBereich Copy()
        {
            // Copy, Clone and the copy constructor all produce the same deep copy of both limits.
            return new UMPPBereich(this);
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        public static bool Equals(UMPPBereich p_ObjA, UMPPBereich p_ObjB)
        {
            // The casts to object make these null checks compare references; without them == would
            // call this overloaded operator again and recurse without end.
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            // Exactly one side is null here, so the pair counts as unequal.
            if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;
            else if (p_ObjA.UmppMin != p_ObjB.UmppMin)
                return false;
            else if (p_ObjA.UmppMax != p_ObjB.UmppMax)
                return false;
            else
                return true;
        }

        /// <summary>
        /// Equals Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn gleich</returns>
        public static bool operator ==(UMPPBereich p_ObjA, UMPPBereich p_ObjB)
        {
            // Both operators route through the static Equals, so null operands are handled and
            // never dereferenced.
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Not Equals Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn nicht gleich</returns>
        public static bool operator !=(UMPPBereich p_ObjA, UMPPBereich p_ObjB)
        {
            return !Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current System.Object.
        /// </summary>
        /// <param name="obj">Object to compare</param>
        /// <returns>true wenn gleich</returns>
        public override bool Equals(Object obj)
        {
            // A non-UMPPBereich argument becomes null through "as" and therefore compares as
            // unequal to this instance.
            return Equals(this, obj as UMPPBereich);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>Hash-Code des Objektes</returns>
        public override int GetHashCode()
        {
            return ((object)UmppMin == null) ? 0 : UmppMin.GetHashCode();
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Erzeugt eine Kopie des Objekte
        /// </summary>
        /// <returns>Kopierte Instanz</returns>
        public Object Clone()
        {
            return Copy();
        }

        #endregion

        #region IEquatable<UMPPBereich> Members

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current System.Object.
        /// </summary>
        /// <param name="other">Object to compare</param>
        /// <returns>true wenn gleich</returns>
        public bool Equals(UMPPBereich other)
        {
            return Equals(this, other);
        }

        #endregion
    }
}
