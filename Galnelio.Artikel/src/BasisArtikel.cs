/*
 * Holds the shared data of an article (key, version, number, maker, packaging units, extra
 * articles, descriptions, country releases, group, sort order, image, weight, usage and
 * containers) and maps each to an XML element for XmlSerializer. Equality is value based: the
 * static Equals(Object, Object) holds the logic, and the == and != operators, the Equals override
 * and both IEquatable methods route to it. The ID is returned as the primary key yet plays no part
 * in equality or the hash. Copy and Clone both go through the copy constructor, which hands the
 * source's values on to the full constructor.
 */
using Galnelio.Common.Data;
using Galnelio.Common.Data.DB;
using Galnelio.Common.Interface;
using Galnelio.Typ;
using System;
using System.Globalization;
using System.Xml.Serialization;
using Galnelio.Artikel.Data;
using Version = Galnelio.Common.Data.Version;
namespace Galnelio.Artikel
{
	[Serializable]
	public class BasisArtikel : IEquatable<BasisArtikel>, IPrimaerschluesselObjekt, IEquatable<IPrimaerschluesselObjekt>, ICloneable
	{

    /// <summary>
    /// Signature for a callback that supplies a CultureInfo; the static getCulture field holds one
    /// such callback, shared by all articles.
    /// </summary>
    public delegate System.Globalization.CultureInfo getCurrentCulture();

    public static getCurrentCulture getCulture;

    #region Variablen

    /// <summary>
    /// getPrimaerschluessel returns this value, but Equals and GetHashCode leave it out, so two
    /// articles with different keys can compare equal.
    /// </summary>
    [XmlElement(ElementName = "PRIMKEY")]
    public PrimaerSchluesselInteger ID { get; set; }

    [XmlElement(ElementName = "VERWENDBARKEIT")]
    public ArtikelVerwendbarkeit ArtikelVerwendbarkeit { get; set; }

    [XmlElement(ElementName = "VERSION")]
    public Version Version { get; set; }

    [XmlElement(ElementName = "ARTIKELNUMMER")]
    public Artikelnummer Artikelnummer { get; set; }

    [XmlElement(ElementName = "HERSTELLER")]
    public Hersteller Hersteller { get; set; }

    /// <summary>
    /// XmlArray puts the items inside one VERPACKUNGS_EINHEIT wrapper element rather than writing
    /// them as repeated elements.
    /// </summary>
    [XmlArray(ElementName = "VERPACKUNGS_EINHEIT")]
    public VerpackungseinheitList Verpackungseinheit { get; set; }

    [XmlElement(ElementName = "ZUSATZ_ARTIKEL")]
    public ZusatzArtikelDictionary ZusatzArtikel { get; set; }

    [XmlElement(ElementName = "ZUSATZ_ARTIKEL_OPTIONAL")]
    public ZusatzArtikelDictionary ZusatzArtikelOptional { get; set; }

    [XmlElement(ElementName = "BESCHREIBUNG")]
    public BeschreibungsList Beschreibung { get; set; }

    [XmlElement(ElementName = "LAENDER_FREIGABE")]
    public LaenderfreigabeDictionary Laenderfreigabe { get; set; }

    [XmlElement("ARTIKEL_GRUPPE")]
    public Artikelgruppe Artikelgruppe { get; set; }

    [XmlElement(ElementName = "SORTIERUNG")]
    public SortierungsDictionary Sortierung { get; set; }

    [XmlElement(ElementName = "IMAGE")]
    public Bild Image { get; set; }

    [XmlElement(ElementName = "GEWICHT")]
    public Gewicht Gewicht { get; set; }

    /// <summary>
    /// Container is neither passed on by the copy constructor nor compared in Equals, so copies
    /// start with it at its default and it never affects equality.
    /// </summary>
    [XmlElement(ElementName = "CONTAINER")]
    public ContainerDictionary Container { get; set; }

    #endregion Variablen

    /// <summary>
    /// Leaves every property at its default; XmlSerializer needs a public parameterless
    /// constructor.
    /// </summary>
    public BasisArtikel()
    {
      ;
    }

    /// <summary>
    /// Passes the source's property values, Container aside, to the full constructor without
    /// calling Clone on any of them; a null source throws NullReferenceException.
    /// </summary>
    public BasisArtikel(BasisArtikel p_Basisartikel) :
      this(
        p_Basisartikel.ID,
        p_Basisartikel.Version,
        p_Basisartikel.Artikelnummer,
        p_Basisartikel.Hersteller,
        p_Basisartikel.Verpackungseinheit,
        p_Basisartikel.ZusatzArtikel,
        p_Basisartikel.ZusatzArtikelOptional,
        p_Basisartikel.Beschreibung,
        p_Basisartikel.Laenderfreigabe,
        p_Basisartikel.Artikelgruppe,
        p_Basisartikel.Sortierung,
        p_Basisartikel.Image,
        p_Basisartikel.Gewicht,
        p_Basisartikel.ArtikelVerwendbarkeit)
    {
      ;
    }

    /// <summary>
    /// Assigns each argument to its property as given, with no null checks; Container is not set
    /// here.
    /// </summary>
    public BasisArtikel(PrimaerSchluesselInteger ID,
      Version p_Version,
      Artikelnummer p_Artikelnummer,
      Hersteller p_Hersteller,
      VerpackungseinheitList p_Verpackungseinheit,
      ZusatzArtikelDictionary p_ZusatzArtikel,
      ZusatzArtikelDictionary p_ZusatzArtikelOptional,
      BeschreibungsList p_Beschreibung,
      LaenderfreigabeDictionary p_Laenderfreigabe,
      Artikelgruppe p_Artikelgruppe,
      SortierungsDictionary p_Sortierung,
      Bild p_Image,
      Gewicht p_Gewicht_kg,
      ArtikelVerwendbarkeit p_Artikelverwendbarkeit)
    {
      // this. is needed because the parameter ID shadows the property of the same name.
      this.ID = ID;
      Version = p_Version;
      Artikelnummer = p_Artikelnummer;
      Hersteller = p_Hersteller;
      Verpackungseinheit = p_Verpackungseinheit;
      ZusatzArtikel = p_ZusatzArtikel;
      ZusatzArtikelOptional = p_ZusatzArtikelOptional;
      Beschreibung = p_Beschreibung;
      Laenderfreigabe = p_Laenderfreigabe;
      Artikelgruppe = p_Artikelgruppe;
      Sortierung = p_Sortierung;
      Image = p_Image;
      Gewicht = p_Gewicht_kg;
      ArtikelVerwendbarkeit = p_Artikelverwendbarkeit;
    }

    #region Copy
    /// <summary>
    /// Same result as Clone but typed as BasisArtikel; called on a subclass it still yields a plain
    /// BasisArtikel, since it uses this class's copy constructor.
    /// </summary>
    public BasisArtikel Copy()
    {
      return new BasisArtikel(this);
    }

    #endregion Copy

    #region Equatable
    /// <summary>
    /// Every equality member here ends up in this method. Because the parameters are Object, == in
    /// the first checks compares references and does not recurse into the operators below.
    /// </summary>
    public static bool Equals(Object p_ObjA, Object p_ObjB)
    {
      if (p_ObjA == p_ObjB)
      {
        return true;
      }

      if (p_ObjA == null || p_ObjB == null)
      {
        return false;
      }

      // Different runtime types never match, so a Schiene and a BasisArtikel with the same base
      // data compare unequal.
      if (!p_ObjA.GetType().Equals(p_ObjB.GetType()))
      {
        return false;
      }

      if (!(p_ObjA is BasisArtikel))
      {
        return true;
      }

      BasisArtikel objA = p_ObjA as BasisArtikel;
      BasisArtikel objB = p_ObjB as BasisArtikel;

      // From here each field is compared with its own type's != operator in declaration order, and
      // the first difference ends the check; ID and Container are not compared.
      if (objA.Version != objB.Version)
      {
        return false;
      }

      if (objA.Artikelnummer != objB.Artikelnummer)
      {
        return false;
      }

      if (objA.Hersteller != objB.Hersteller)
      {
        return false;
      }

      if (objA.Verpackungseinheit != objB.Verpackungseinheit)
      {
        return false;
      }

      if (objA.ZusatzArtikel != objB.ZusatzArtikel)
	    {
        return false;
	    }

      if (objA.ZusatzArtikelOptional != objB.ZusatzArtikelOptional)
	    {
        return false;
	    }

      if (objA.Beschreibung != objB.Beschreibung)
      {
        return false;
      }

      if (objA.Laenderfreigabe != objB.Laenderfreigabe)
      {
        return false;
      }

      if (objA.Artikelgruppe != objB.Artikelgruppe)
      {
        return false;
      }

      if (objA.Sortierung != objB.Sortierung)
      {
        return false;
      }

      // Image alone goes through Object.Equals, which treats two nulls as equal and otherwise
      // calls Image's Equals.
      if (!Object.Equals(objA.Image, objB.Image))
      {
        return false;
      }

      if (objA.Gewicht != objB.Gewicht)
      {
        return false;
      }

      if (objA.ArtikelVerwendbarkeit != objB.ArtikelVerwendbarkeit)
      {
        return false;
      }

      return true;
    }
    
    /// <summary>
    /// Both operators call the static Equals(Object, Object) above, so a == null is true only when
    /// a is null.
    /// </summary>
    public static bool operator ==(BasisArtikel p_ObjA, BasisArtikel p_ObjB)
    {
      return Equals(p_ObjA, p_ObjB);
    }

    public static bool operator !=(BasisArtikel p_ObjA, BasisArtikel p_ObjB)
    {
      return !Equals(p_ObjA, p_ObjB);
    }

    /// <summary>
    /// An argument that is not a BasisArtikel becomes null under as, and since this is never null
    /// the result is false.
    /// </summary>
    public override bool Equals(Object obj)
    {
      return BasisArtikel.Equals(this, obj as BasisArtikel);
    }

    /// <summary>
    /// Hash rests on the SolS article number, which equal articles share; ID takes no part, as in
    /// Equals. A missing number gives 0.
    /// </summary>
    public override int GetHashCode()
    {
      if (Artikelnummer != null && Artikelnummer.ArtikelnummerSolS != null)
      {
        return Artikelnummer.ArtikelnummerSolS.GetHashCode();
      }

      return 0;
    }

    /// <summary>
    /// Returns the text of the BEZEICHNUNG description; throws NullReferenceException when
    /// Beschreibung is null.
    /// </summary>
    public override string ToString()
    {
      return Beschreibung[Beschreibungsart.BEZEICHNUNG].getText();
    }

    #endregion Equatable

    #region IEquatable<BasisArtikel> Members

    public bool Equals(BasisArtikel other)
    {
      return BasisArtikel.Equals(this, other);
    }

    #endregion IEquatable<BasisArtikel> Members

    #region ICloneable Members

    public object Clone()
    {
      return new BasisArtikel(this);
    }

    #endregion ICloneable Members

    #region IPrimaerschluesselObjekt Member

    /// <summary>
    /// Returns ID as the primary key, so a default-built article yields ID's default.
    /// </summary>
    public IPrimaerschluessel getPrimaerschluessel()
    {
      return ID;
    }

    /// <summary>
    /// An IPrimaerschluesselObjekt of another runtime type fails the type check in the static
    /// Equals, so only an equal article of the same class matches.
    /// </summary>
    public bool Equals(IPrimaerschluesselObjekt other)
    {
      return BasisArtikel.Equals(this, other);
    }

    #endregion IPrimaerschluesselObjekt Member
	}
}
