using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;

namespace Galnelio.Artikel.PVM.Data
{
    /// <summary>
    /// Liste von technischen Parametern die nach Spannung bzw. Strom aufgeteilt sind
    /// </summary>
    [Serializable]
    public class Elektrisch : ICloneable, IEquatable<Elektrisch>
    {
        #region Konstruktoren
        /// <summary>
        /// Ctor.
        /// </summary>
        public Elektrisch()
        {
            // The default instance holds two empty values, so the TK getters can be called on it
            // without a null check.
            Value_Statisch = new TechnischerWertMitTK();
            Value_Initial = new TechnischerWertMitTK();
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_Value_Statisch">Statische Werte</param>
        /// <param name="p_Value_Initial">Initiale Werte</param>
        public Elektrisch(TechnischerWertMitTK p_Value_Statisch, TechnischerWertMitTK p_Value_Initial)
        {
            // Unlike the parameterless constructor, a null argument leaves that value null, and
            // the matching TK getter then throws.
            if (p_Value_Statisch != null)
                Value_Statisch = p_Value_Statisch.Copy();
            if (p_Value_Initial != null)
                Value_Initial = p_Value_Initial.Copy();
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_Value">Quellobjekt</param>
        public Elektrisch(Elektrisch p_Value)
        {
            // A null source leaves both values null.
            if (p_Value != null)
            {
                // Each value is copied separately so the new object shares no TechnischerWertMitTK
                // instance with the source.
                if (p_Value.Value_Statisch != null)
                    Value_Statisch = p_Value.Value_Statisch.Copy();
                if (p_Value.Value_Initial != null)
                    Value_Initial = p_Value.Value_Initial.Copy();
            }
        }

        #endregion

        #region Member
        /// <summary>
        /// Werte spannungsabhängig
        /// </summary>
        [XmlElement(ElementName = "VALUE_STATISCH")]
        public TechnischerWertMitTK Value_Statisch { get; set; }

        /// <summary>
        /// Werte spannungsunabhängig
        /// </summary>
        [XmlElement(ElementName = "VALUE_INITIAL")]
        public TechnischerWertMitTK Value_Initial { get; set; }
        #endregion

        #region Methode, Funktionen

        /// <summary>
        /// Kopiert das Objekt
        /// </summary>
        /// <returns>Kopie des Objektes</returns>
        public Elektrisch Copy()
        {
            // Copy and Clone both create the same deep copy.
            return new Elektrisch(this);
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        public static bool Equals(Elektrisch p_ObjA, Elektrisch p_ObjB)
        {
            // The casts to object avoid recursion into the overloaded == operator.
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            // Only one operand is null, so the objects differ.
            if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;
            else if (p_ObjA.Value_Statisch != p_ObjB.Value_Statisch)
                return false;
            else if (p_ObjA.Value_Initial != p_ObjB.Value_Initial)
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
        public static bool operator ==(Elektrisch p_ObjA, Elektrisch p_ObjB)
        {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Not Equals Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn nicht gleich</returns>
        public static bool operator !=(Elektrisch p_ObjA, Elektrisch p_ObjB)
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
            // Objects of another type become null and compare as unequal.
            return Equals(this, obj as Elektrisch);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>Hash-Code des Objektes</returns>
        public override int GetHashCode()
        {
            // The hash code comes from the two values, matching Equals.
            unchecked
            {
                int hash = 17;
                hash = hash * 31 + ((object)Value_Statisch != null ? Value_Statisch.GetHashCode() : 0);
                hash = hash * 31 + ((object)Value_Initial != null ? Value_Initial.GetHashCode() : 0);
                return hash;
            }
        }

        /// <summary>
        /// Gibt den Wert für die initiale Last zurück.
        /// </summary>
        public double GetTK_Initial_ProzentProKlevin()
        {
            // This requires Value_Initial to be non-null; otherwise a NullReferenceException is
            // thrown.
            return Value_Initial.GetTK_ProzentProKlevin();
        }

        /// <summary>
        /// Gibt den Wert für statischen Betrieb zurück.
        /// </summary>
        public double GetTK_Statisch_ProzentProKlevin()
        {
            // This requires Value_Statisch to be non-null; otherwise a NullReferenceException is
            // thrown.
            return Value_Statisch.GetTK_ProzentProKlevin();
        }

        #endregion

        #region IEquatable<Elektrisch> Members

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current System.Object.
        /// </summary>
        /// <param name="other">Object to compare</param>
        /// <returns>true wenn gleich</returns>
        public bool Equals(Elektrisch other)
        {
            return Equals(this, other);
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// Erzeugt eine Kopie des Objekte
        /// </summary>
        /// <returns>Kopierte Instanz</returns>
        public object Clone()
        {
            return new Elektrisch(this);
        }
        #endregion
    }
}
