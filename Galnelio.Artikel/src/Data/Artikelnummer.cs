using System;
using System.Xml.Serialization;

namespace Galnelio.Artikel.Data
{
    /// <summary>
    /// Enthält die verschiedenen Artikelnummern
    /// </summary>
    [Serializable]
    public class Artikelnummer : ICloneable, IEquatable<Artikelnummer>
    {
        #region Konstruktoren

        /// <summary>
        /// Der Ctor.
        /// </summary>
        public Artikelnummer()
        {
            // Every number starts as an empty string instead of null, so a default instance can be
            // compared and hashed without null checks.
            ArtikelnummerSolS = string.Empty;
            ArtikelnummerKunde = string.Empty;
            BestellNummer = string.Empty;
            RevisionNummer = string.Empty;
        }

        /// <summary>
        /// Ctor.
        /// </summary>
        /// <param name="p_ArtikelnummerMelvaTo">Artikelnummer nach MelvaTo-Artikel-Standard</param>
        /// <param name="p_ArtikelnummerKunde">Artikelnummer des Kunden</param>
        /// <param name="p_BestellNummer">Bestellnummer</param>
        /// <param name="p_Revisionsnummer">Revisionsnummer der Station</param>
        public Artikelnummer(string p_ArtikelnummerMelvaTo, string p_ArtikelnummerKunde, string p_BestellNummer, string p_Revisionsnummer)
        {
            // The values are stored as given; null is accepted here and is not replaced by an
            // empty string.
            ArtikelnummerSolS = p_ArtikelnummerMelvaTo;
            ArtikelnummerKunde = p_ArtikelnummerKunde;
            BestellNummer = p_BestellNummer;
            RevisionNummer = p_Revisionsnummer;
        }

        /// <summary>
        /// Konstruktor der den Inhalt eines anderen Objektes kopiert.
        /// </summary>
        /// <param name="p_Artikelnummer">das andere Objekt</param>
        public Artikelnummer(Artikelnummer p_Artikelnummer)
        {
            // A null source leaves all four numbers null rather than empty, unlike the
            // parameterless constructor.
            if (p_Artikelnummer != null)
            {
                // Strings are immutable, so copying the references is enough for an independent
                // copy.
                ArtikelnummerSolS = p_Artikelnummer.ArtikelnummerSolS;
                ArtikelnummerKunde = p_Artikelnummer.ArtikelnummerKunde;
                BestellNummer = p_Artikelnummer.BestellNummer;
                RevisionNummer = p_Artikelnummer.RevisionNummer;
            }
        }
        #endregion

        #region Member
        /// <summary>
        /// <para>Artikelnummer der Komponente.</para>
        /// <para>Format: XY-YYYYY-N</para>
        /// <para>XYYYYY : die vom Hersteller angegebene Artikelnummer (Type)</para> 
        /// <para>X: (String) Steht für die Modulklasse des Moduls: X = A,B,C,D,I,E | 
        /// A= String-Modul/Abgedeckt (A-Module/Poly/Glas/Rückseitenfolie/Aluminiumrahmen/&lt;10Watt Peak) | 
        /// B= String-Modul/Abgedeckt größer (B-Module/Poly/Glas/Rückseitenfolie/Aluminiumrahmen/&gt;10Watt Peak) | 
        /// C= Hardglas/Laminat-Module (C-Module/CIS/a-Si/Hard Glas/Monolithisches Laminat) | 
        /// D= Dünnfilm Supermodul (D-Module/CIS/a-SI/Hard Glas - großes Dünnschichtmodul, dessen aktive Fläche gleich der Fläche des Supermoduls ist) | 
        /// I= String-Modul/Abgedeckt (I-Module/Laminate/Hard Glas/Harzübertragen/Elektrisch isoliert) | 
        /// E = String-Modul/Abgedeckt (E-Module/Laminate/Hard Glas/Harzübertragen/niedrige Spannung/Metalle (Rückseite und Rahmen) | </para>
        /// <para>Y: (String(5)) Nummer des Herstellers</para> 
        /// <para>N: (String(3)) Länderkennzeichen: GER für Deutschland</para>
        /// <para>Die Melvato-Artikelnummer wird nach dem Import des Datensatzes automatisch erzeugt, wenn der Manufacturer richtig ist und der Datensatz 
        /// einer bekannten Komponenten- und Herstellernummer zugewiesen werden kann.</para>
        /// </summary> 
        [XmlElement(ElementName = "MELVATO")]
        public string ArtikelnummerSolS { get; set; }

        /// <summary>
        /// <para>
        /// Artikelnummer des Kunden
        /// </para>
        /// </summary> 
        [XmlElement(ElementName = "KUNDE")]
        public string ArtikelnummerKunde { get; set; }

        /// <summary>
        /// <para>
        /// Bestellnummer des Artikels.
        /// </para>
        /// </summary>
        [XmlElement(ElementName = "BESTELLNUMMER")]
        public string BestellNummer { get; set; }

        /// <summary>
        /// <para>
        /// Revisionsnummer der Station
        /// </para>
        /// </summary>
        [XmlElement(ElementName = "REVISIONSNUMMER")]
        public string RevisionNummer { get; set; }
        #endregion

        #region Methoden, Funktionen

        /// <summary>
        /// Kopiert das Objekt
        /// </summary>
        /// <returns>Kopie des Objektes</returns>
        public Artikelnummer Copy()
        {
            return new Artikelnummer(this);
        }

        /// <summary>
        /// Determines whether the specified objects are equal.
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        public static bool Equals(Artikelnummer p_ObjA, Artikelnummer p_ObjB)
        {
            // Casting to object keeps these null checks from calling the overloaded == operator
            // and recursing.
            if ((object)p_ObjA == null && (object)p_ObjB == null)
                return true;
            // Only one side is null at this point, so the result is false.
            if ((object)p_ObjA == null)
                return false;
            else if ((object)p_ObjB == null)
                return false;
            else if (p_ObjA.ArtikelnummerSolS != p_ObjB.ArtikelnummerSolS)
                return false;
            else if (p_ObjA.ArtikelnummerKunde != p_ObjB.ArtikelnummerKunde)
                return false;
            else if (p_ObjA.BestellNummer != p_ObjB.BestellNummer)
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
        public static bool operator ==(Artikelnummer p_ObjA, Artikelnummer p_ObjB)
        {
            return Equals(p_ObjA, p_ObjB);
        }

        /// <summary>
        /// Not Equals Operator
        /// </summary>
        /// <param name="p_ObjA">Objekt 1</param>
        /// <param name="p_ObjB">Objekt 2</param>
        /// <returns>true wenn nicht gleich</returns>
        public static bool operator !=(Artikelnummer p_ObjA, Artikelnummer p_ObjB)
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
            // Any argument that is not an Artikelnummer becomes null and compares as unequal.
            return Equals(this, obj as Artikelnummer);
        }

        #endregion

        #region IEquatable<Artikelnummer> Members

        /// <summary>
        /// This is an explicit interface implementation, so it is only reachable through an
        /// IEquatable&lt;Artikelnummer&gt; reference; direct calls resolve to Equals(object).
        /// </summary>
        bool IEquatable<Artikelnummer>.Equals(Artikelnummer other)
        {
            return Equals(this, other);
        }

        #endregion

        #region ICloneable Members

        /// <summary>
        /// This is an explicit interface implementation; callers with an Artikelnummer reference
        /// should use Copy.
        /// </summary>
        Object ICloneable.Clone()
        {
            return new Artikelnummer(this);
        }

        #endregion

        #region Überladung der Object-Methoden
        public override int GetHashCode()
        {
            // Calling GetHashCode on a null string throws, so the three numbers Equals compares must
            // be non-null here. Instances from the parameterless constructor meet this, but the
            // other constructors may not.
            return ArtikelnummerSolS.GetHashCode() + ArtikelnummerKunde.GetHashCode() + BestellNummer.GetHashCode();
        }
        #endregion
    }
}
