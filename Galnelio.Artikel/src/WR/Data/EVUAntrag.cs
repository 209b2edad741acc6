using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;
using Galnelio.Typ;

namespace Galnelio.Artikel.WR.Data
{
    /// <summary>
    /// Beschreibt die Angaben für den EVU-Antrag.
    /// </summary>
    [Serializable]
    public class EVUAntrag : ICloneable, IEquatable<EVUAntrag>
    {

        #region Konstruktoren

        /// <summary>
        /// Ctor.
        /// </summary>
        public EVUAntrag()
        {
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_Pulszahl">Pulszahl</param>
        /// <param name="p_Scheinleistung">Scheinleistung</param>
        /// <param name="p_ENS">ENS</param>
        /// <param name="p_Inselbetrieb">Inselbetrieb</param>
        /// <param name="p_Steuerung">Steuerung</param>
        public EVUAntrag(int p_Pulszahl, WertMitEinheit p_Scheinleistung,
            Entscheidung p_ENS, Entscheidung p_Inselbetrieb, Entscheidung p_Steuerung)
        {
            // Pulszahl is a value type and is always taken over, even when every reference
            // argument is null.
            Pulszahl = p_Pulszahl;
            // Each reference value is copied only when it is present, so a null argument leaves
            // that property null.
            if (p_Scheinleistung != null)
                Scheinleistung = p_Scheinleistung.Copy();
            if (p_ENS != null)
                ENS = p_ENS.Copy();
            if (p_Inselbetrieb != null)
                Inselbetrieb = p_Inselbetrieb.Copy();
            if (p_Steuerung != null)
                Steuerung = p_Steuerung.Copy();
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_EVUAntrag">EVU-Antrag</param>
        public EVUAntrag(EVUAntrag p_EVUAntrag)
        {
            // A null source gives an empty request with Pulszahl 0 and all reference properties
            // null.
            if (p_EVUAntrag != null)
            {
                Pulszahl = p_EVUAntrag.Pulszahl;
                // Deep copies keep this request independent of later changes to the source's
                // values.
                if (p_EVUAntrag.Scheinleistung != null)
                    Scheinleistung = p_EVUAntrag.Scheinleistung.Copy();
                if (p_EVUAntrag.ENS != null)
                    ENS = p_EVUAntrag.ENS.Copy();
                if (p_EVUAntrag.Inselbetrieb != null)
                    Inselbetrieb = p_EVUAntrag.Inselbetrieb.Copy();
                if (p_EVUAntrag.Steuerung != null)
                    Steuerung = p_EVUAntrag.Steuerung.Copy();
            }
        }

        #endregion

        #region Member

        /// <summary>
        /// <para>Pulszahl</para>
        /// </summary>
        [XmlElement(ElementName = "PULSZAHL")]
        public int Pulszahl { get; set; }

        /// <summary>
        /// <para>Scheinleistung</para>
        /// </summary>
        [XmlElement(ElementName = "SCHEINLEISTUNG")]
        public WertMitEinheit Scheinleistung { get; set; }

        /// <summary>
        /// <para>ENS</para>
        /// </summary>
        [XmlElement(ElementName = "ENS")]
        public Entscheidung ENS { get; set; }

        /// <summary>
        /// <para>Inselbetrieb</para>
        /// </summary>
        [XmlElement(ElementName = "INSELBETRIEB")]
        public Entscheidung Inselbetrieb { get; set; }

        /// <summary>
        /// <para>Steuerung</para>
        /// </summary>
        [XmlElement(ElementName = "STEUERUNG")]
        public Entscheidung Steuerung { get; set; }

        #endregion

        #region Methoden, Funktionen

        /// <summary>
        /// Kopiert das Objekt
        /// </summary>
        /// <returns>Kopie des Objektes</returns>
        public EVUAntrag Copy()
        {
            // Copy and Clone both go through the copy constructor, so they produce the same deep
            // copy.
            return new EVUAntrag(this);
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        public static bool Equals(EVUAntrag p_ObjA, EVUAntrag p_ObjB)
        {
            // The casts to object prevent recursion into the overloaded == operator.
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            // One side is null and the other is not, so the result is false.
            if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;
            else if (p_ObjA.Pulszahl != p_ObjB.Pulszahl)
                return false;
            else if(p_ObjA.Scheinleistung != p_ObjB.Scheinleistung)
                return false;
            else if (p_ObjA.ENS != p_ObjB.ENS)
                return false;
            else if (p_ObjA.Inselbetrieb != p_ObjB.Inselbetrieb)
                return false;
            else if (p_ObjA.Steuerung != p_ObjB.Steuerung)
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
        public static bool operator ==(EVUAntrag p_ObjA, EVUAntrag p_ObjB)
        {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Not Equals Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn nicht gleich</returns>
        public static bool operator !=(EVUAntrag p_ObjA, EVUAntrag p_ObjB)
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
            // Arguments of any other type become null through "as" and compare as unequal.
            return Equals(this, obj as EVUAntrag);
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>Hash-Code des Objektes</returns>
        public override int GetHashCode()
        {
            return Pulszahl;
        }

        #endregion

        #region IEquatable<EVUAntrag> Members

        /// <summary>
        /// Determines whether the specified System.Object is equal to the current System.Object.
        /// </summary>
        /// <param name="other">Object to compare</param>
        /// <returns>true wenn gleich</returns>
        public bool Equals(EVUAntrag other)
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
