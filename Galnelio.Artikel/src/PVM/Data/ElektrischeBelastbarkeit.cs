using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;

namespace Galnelio.Artikel.PVM.Data
{
    /// <summary>
    /// Beschreibt die elektrische Belastbarkeit einer Solarzelle.
    /// </summary>
    [Serializable]
    public class ElektrischeBelastbarkeit : ICloneable, IEquatable<ElektrischeBelastbarkeit>
    {
        #region Konstruktoren

        /// <summary>
        /// Ctor.
        /// </summary>
        public ElektrischeBelastbarkeit()
        {
            // Both limits start as empty values, so a new instance never holds null properties.
            MaxSystemspannung = new WertMitEinheit();
            MaxRueckstrom = new WertMitEinheit();

        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="pElektrischeBelastbarkeit">Elektrische Belastbarkeit</param>
        public ElektrischeBelastbarkeit(ElektrischeBelastbarkeit pElektrischeBelastbarkeit)
        {
            // Each limit is copied, so the copy shares no WertMitEinheit instance with the source;
            // a null limit stays null. A null argument throws here.
            if (pElektrischeBelastbarkeit.MaxSystemspannung != null)
                MaxSystemspannung = pElektrischeBelastbarkeit.MaxSystemspannung.Copy();
            if (pElektrischeBelastbarkeit.MaxRueckstrom != null)
                MaxRueckstrom = pElektrischeBelastbarkeit.MaxRueckstrom.Copy();
        }

        #endregion

        #region Member

        /// <summary>
        /// <para>MaxSystemspannung</para>
        /// </summary>
        [XmlElement(ElementName = "MAX_SYSTEM_SPANNUNG")]
        public WertMitEinheit MaxSystemspannung { get; set; }

        /// <summary>
        /// <para>MaxRueckstrom</para>
        /// </summary>
        [XmlElement(ElementName = "MAX_RUECK_STROM")]
        public WertMitEinheit MaxRueckstrom { get; set; }

        #endregion

        #region Methoden, Funktionen
        /// <summary>
        /// Kopiert das Objekt
        /// </summary>
        /// <returns>Kopie des Objektes</returns>
        public ElektrischeBelastbarkeit Copy()
        {
            // Copy and Clone both use the copy constructor, which duplicates the limit values.
            return new ElektrischeBelastbarkeit(this);
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        public static bool Equals(ElektrischeBelastbarkeit p_ObjA, ElektrischeBelastbarkeit p_ObjB)
        {
            // The casts to object keep the null checks from calling the overloaded operator again.
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            // Exactly one side is null, so the objects differ.
            if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;
            else if (p_ObjA.MaxSystemspannung != p_ObjB.MaxSystemspannung)
                return false;
            else if (p_ObjA.MaxRueckstrom != p_ObjB.MaxRueckstrom)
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
        public static bool operator ==(ElektrischeBelastbarkeit p_ObjA, ElektrischeBelastbarkeit p_ObjB)
        {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Not Equals-Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn nicht gleich</returns>
        public static bool operator !=(ElektrischeBelastbarkeit p_ObjA, ElektrischeBelastbarkeit p_ObjB)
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
            // A non-matching type becomes null and compares as unequal.
            return Equals(this, obj as ElektrischeBelastbarkeit);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>Hash-Code des Objektes</returns>
        public override int GetHashCode()
        {
            return ((object)MaxSystemspannung == null) ? 0 : MaxSystemspannung.GetHashCode();
        }

        #endregion

        #region IEquatable<ElektrischeBelastbarkeit> Members

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current System.Object.
        /// </summary>
        /// <param name="other">Object to compare</param>
        /// <returns>true wenn gleich</returns>
        public bool Equals(ElektrischeBelastbarkeit other)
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
            return new ElektrischeBelastbarkeit(this);
        }
        
        #endregion
    }
}
