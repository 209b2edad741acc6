/*
 * Holds the length and connection type of a connection cable for XML serialization, and gives it
 * value semantics. The constructors taking arguments store the result of Copy() on each part
 * rather than the passed objects, and Copy goes through the copy constructor. The operators, both
 * Equals overrides and IEquatable all route through the static two-argument Equals, which compares
 * both properties. CompareTo orders instances by the numeric length value alone.
 */
#region Includes
using System;
using System.Xml.Serialization;
using Galnelio.Common.Data;
using Galnelio.Typ;
#endregion

namespace Galnelio.Artikel.PVM.Data
{
    /// <summary>
    /// Datencontainer für ein Anschlusskabel
    /// </summary>
	[Serializable]
    public class Anschlusskabel : IEquatable<Anschlusskabel>, ICloneable, IComparable
    {
        #region Kontruktoren / Destruktoren

        /// <summary>
        /// Standard-Konstruktor
        /// </summary>
		public Anschlusskabel()
        {
            // Unlike the other constructors, the parameterless one, which XmlSerializer requires,
            // sets both properties: Laenge gets a new WertMitEinheit and Anschluss the static
            // UNBEKANNT instance, assigned directly without Copy.
            Laenge = new WertMitEinheit();
            Anschluss = Anschluss.UNBEKANNT;
        }

        /// <summary>
        /// Komplexer-Konstruktor
        /// </summary>
        /// <param name="p_Laenge"></param>
        /// <param name="p_Anschluss"></param>
		public Anschlusskabel(WertMitEinheit p_Laenge, Anschluss p_Anschluss)
        {
			// A null argument leaves the matching property null, so an instance built here can
			// lack a length or a connection type.
			if(p_Laenge != null)
            {
				Laenge = p_Laenge.Copy();
            }

			if(p_Anschluss != null)
            {
				Anschluss = p_Anschluss.Copy();
            }
        }

        /// <summary>
        /// Kopierkonstruktor
        /// </summary>
        /// <param name="p_Anschlusskabel"></param>
        public Anschlusskabel(Anschlusskabel p_Anschlusskabel)
        {
            // A null source, or a null property on it, leaves the matching property null as well.
            if (p_Anschlusskabel != null)
            {
                if (p_Anschlusskabel.Laenge != null)
                {
                    Laenge = p_Anschlusskabel.Laenge.Copy();
                }


                if (p_Anschlusskabel.Anschluss != null)
                {
                    Anschluss = p_Anschlusskabel.Anschluss.Copy();
                }
            }
        }

        #endregion




        #region XML-Daten

        /// <summary>
        /// Länge des Anschlusskabel in [m]
        /// </summary>
		[XmlElement(ElementName = "LAENGE")]
        public WertMitEinheit Laenge { get; set; }

        /// <summary>
        /// Anschlussart
        /// </summary>
        [XmlElement(ElementName = "ANSCHLUSSART")]
        public Anschluss Anschluss { get; set; }

        #endregion




        #region Methoden

        /// <summary>
        /// Gibt eine vollständige Kopie des Objektes weiter
        /// </summary>
        /// <returns></returns>
        public Anschlusskabel Copy()
        {
            // Because Copy delegates to the copy constructor, null parts of this instance stay
            // null in the result.
            return new Anschlusskabel(this);
        }

        #endregion

        #region Statische Methoden

        /// <summary>
        /// Gleichheit
        /// </summary>
        /// <param name="p_ObjA"></param>
        /// <param name="p_ObjB"></param>
        /// <returns></returns>
        public static bool Equals(Anschlusskabel p_ObjA, Anschlusskabel p_ObjB)
        {
            // Sonderfall null
            if ((object)p_ObjA == null && (object)p_ObjB == null)
            {
                // The casts to object force reference comparison; without them the overloaded ==
                // of this class would call back into this method and recurse endlessly. Two nulls
                // count as equal, exactly one null as unequal.
                return true;
            }

            if ((object)p_ObjA == null)
            {
                return false;
            }

            if ((object)p_ObjB == null)
            {
                return false;
            }

            // Each property is compared with the != operator of its own type, so whether two
            // lengths or connection types match follows how those types define it.
            if (p_ObjA.Laenge != p_ObjB.Laenge)
            {
                return false;
            }

            if (p_ObjA.Anschluss != p_ObjB.Anschluss)
            {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Gleichheits-Operator
        /// </summary>
        /// <param name="p_ObjA"></param>
        /// <param name="p_ObjB"></param>
        /// <returns></returns>
        public static bool operator ==(Anschlusskabel p_ObjA, Anschlusskabel p_ObjB)
        {
            // Overload resolution picks the static Equals(Anschlusskabel, Anschlusskabel) here
            // rather than object.Equals, as it is the more specific match.
            return Equals(p_ObjA, p_ObjB);
        }


        /// <summary>
        /// Ungleichheits-Operator
        /// </summary>
        /// <param name="p_ObjA"></param>
        /// <param name="p_ObjB"></param>
        /// <returns></returns>
        public static bool operator !=(Anschlusskabel p_ObjA, Anschlusskabel p_ObjB)
        {
            return !Equals(p_ObjA, p_ObjB);
        }

        #endregion

        #region IEquatable-Interface

        /// <summary>
        /// Equals-Methode
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public override bool Equals(object obj)
        {
            // The as cast turns any other type into null, so comparing with a non-Anschlusskabel
            // yields false.
            return Equals(this, obj as Anschlusskabel);
        }


        /// <summary>
        /// GetHash-Methode
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            unchecked
            {
                // Uses the 17/31 scheme with 0 for a null part, so with both properties null the
                // result is 17 * 31 * 31 = 16337; unchecked lets the multiplication wrap on
                // overflow instead of throwing even in a checked build.
                int hash = 17;
                hash = hash * 31 + (Laenge != null ? Laenge.GetHashCode() : 0);
                hash = hash * 31 + (Anschluss != null ? Anschluss.GetHashCode() : 0);
                return hash;
            }
        }


        /// <summary>
        /// Equals mit Typ
        /// </summary>
        /// <param name="other"></param>
        /// <returns></returns>
        public bool Equals(Anschlusskabel other)
        {
            return Equals(this, other);
        }

        #endregion

        #region ICloneable

        /// <summary>
        /// Clone-Methode
        /// </summary>
        /// <returns></returns>
        public object Clone()
        {
            // Returns the same copy as Copy, typed as object for ICloneable.
            return Copy();
        }

        #endregion

        #region IComparable

        /// <summary>
        /// CompareTo-Methode
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public int CompareTo(object obj)
        {
			// object.Equals returns true for the same reference and otherwise, for non-null obj,
			// calls the Equals override, so instances equal in both properties give 0 before any
			// length is read.
			if(Object.Equals(this, obj))
            {
				return 0;
            }

			if(((obj as Anschlusskabel) != null) && (this != null) && (obj != null))
            {
				// The order is descending by Laenge.Wert: for this = 2 and obj = 5 the result is
				// 1, so this sorts after obj. Both Laenge values are expected to be set.
				if(((Anschlusskabel)obj).Laenge.Wert > this.Laenge.Wert)
                {
					return 1;
                }

				if(((Anschlusskabel)obj).Laenge.Wert < this.Laenge.Wert)
                {
					return -1;
                }

				// Equal length values give 0 even when the connection types differ.
				return 0;
            }

			// Null or any object that is not an Anschlusskabel yields -1.
			return -1;
        }

        #endregion
    }
}
