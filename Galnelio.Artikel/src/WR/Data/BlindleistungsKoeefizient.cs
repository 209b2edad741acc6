using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;

namespace Galnelio.Artikel.WR.Data
{
    /// <summary>
    /// Beschreibt den Blindleistungskoeffizienten
    /// überregt und untererregt.
    /// </summary>
    [Serializable]
    public class BlindleistungsKoeefizient : ICloneable, IEquatable<BlindleistungsKoeefizient>
    {
        #region Konstruktoren

        /// <summary>
        /// Ctor.
        /// </summary>
        public BlindleistungsKoeefizient()
        {
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_CosPhiUebererregt">CosPhiUebererregt</param>
        /// <param name="p_CosPhiUntererregt">CosPhiUntererregt</param>
        public BlindleistungsKoeefizient(WertMitEinheit p_CosPhiUebererregt,
            WertMitEinheit p_CosPhiUntererregt)
        {
            // Null arguments leave the factor null; other values are copied so the caller keeps
            // sole ownership of the passed objects.
            if (p_CosPhiUebererregt != null)
                CosPhiUebererregt = p_CosPhiUebererregt.Copy();
            if (p_CosPhiUntererregt != null)
                CosPhiUntererregt = p_CosPhiUntererregt.Copy();
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_BlindleistungsKoeefizient">Blindleistungskoeffizient</param>
        public BlindleistungsKoeefizient(BlindleistungsKoeefizient p_BlindleistungsKoeefizient)
        {
            // A null source yields an instance with both factors null.
            if (p_BlindleistungsKoeefizient != null)
            {
                // Each factor is deep-copied on its own, so one missing factor does not stop the
                // other from being copied.
                if (p_BlindleistungsKoeefizient.CosPhiUebererregt != null)
                    CosPhiUebererregt = p_BlindleistungsKoeefizient.CosPhiUebererregt.Copy();
                if (p_BlindleistungsKoeefizient.CosPhiUntererregt != null)
                    CosPhiUntererregt = p_BlindleistungsKoeefizient.CosPhiUntererregt.Copy();
            }
        }
        #endregion

        #region Member

        /// <summary>
        /// <para>CosPhiUebererregt</para>
        /// </summary>
        [XmlElement(ElementName = "COS_PHI_UEBERERREGT")]
        public WertMitEinheit CosPhiUebererregt { get; set; }

        /// <summary>
        /// <para>CosPhiUntererregt</para>
        /// </summary>
        [XmlElement(ElementName = "COS_PHI_UNTERERREGT")]
        public WertMitEinheit CosPhiUntererregt { get; set; }

        #endregion

        #region Methoden, Funktionen

        /// <summary>
        /// Kopiert das Objekt
        /// </summary>
        /// <returns>Kopie des Objektes</returns>
        public BlindleistungsKoeefizient Copy()
        {
            // Clone returns this same deep copy.
            return new BlindleistungsKoeefizient(this);
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        public static bool Equals(BlindleistungsKoeefizient p_ObjA, BlindleistungsKoeefizient p_ObjB)
        {
            // The casts to object make these reference comparisons and avoid recursion into the
            // operator ==.
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            // One operand is null and the other is not, so the result is false.
            if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;
            else if (p_ObjA.CosPhiUebererregt != p_ObjB.CosPhiUebererregt)
                return false;
            else if (p_ObjA.CosPhiUntererregt != p_ObjB.CosPhiUntererregt)
                return false;
            else
                return true;
        }

        /// <summary>
        /// Equals-Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn gleich</returns>
        public static bool operator ==(BlindleistungsKoeefizient p_ObjA, BlindleistungsKoeefizient p_ObjB)
        {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Not Equals-Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn nicht gleich</returns>
        public static bool operator !=(BlindleistungsKoeefizient p_ObjA, BlindleistungsKoeefizient p_ObjB)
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
            // Arguments of another type become null and are reported as unequal.
            return Equals(this, obj as BlindleistungsKoeefizient);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>Hash-Code des Objektes</returns>
        public override int GetHashCode()
        {
            return ((object)CosPhiUebererregt == null) ? 0 : CosPhiUebererregt.GetHashCode();
        }

        #endregion

        #region IEquatable<BlindleistungsKoeefizient> Members

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current System.Object.
        /// </summary>
        /// <param name="other">Object to compare</param>
        /// <returns>true wenn gleich</returns>
        public bool Equals(BlindleistungsKoeefizient other)
        {
            return Equals(this, other);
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
    }
}
