/*
 * Models a rail as an article with a length and a rail type on top of the base data, serialized as
 * LAENGE and SCHIENENTYP. Every constructor reaches the BasisArtikel copy constructor, so base
 * data is always taken from an existing article. Equality first requires the base comparison
 * through the inherited != operator, which also demands the same runtime type, then compares rail
 * type and length; the hash is the base hash.
 */
using Galnelio.Common.Data;
using Galnelio.Common.Data.DB;
using Galnelio.Common.Interface;
using Galnelio.Typ;
using System;
using System.Xml.Serialization;
using Galnelio.Artikel.Profil;
namespace Galnelio.Artikel
{
	public class Schiene : BasisArtikel, IEquatable<Schiene>, ICloneable
	{
    #region Variablen

    [XmlElement(ElementName = "LAENGE")]
    public WertMitEinheit Laenge { get; set; }

    [XmlElement(ElementName = "SCHIENENTYP")]
    public Schienentyp Schienentyp { get; set; }

    #endregion Variablen

    /// <summary>
    /// Default rail: an empty base article, length 0 in Unit.METER_DREI_NKST and a new Schienentyp.
    /// </summary>
    public Schiene() :
      this(new BasisArtikel(), new WertMitEinheit(0, Unit.METER_DREI_NKST), new Schienentyp())
    {
      ;
    }

    /// <summary>
    /// Base data comes from p_BasisArtikel through its copy constructor, so that argument must not
    /// be null.
    /// </summary>
    public Schiene(
      BasisArtikel p_BasisArtikel,
      WertMitEinheit p_Laenge,
      Schienentyp p_Schienentyp) :
      base(p_BasisArtikel)
    {
      Laenge = p_Laenge;
      Schienentyp = p_Schienentyp;
    }

    /// <summary>
    /// p_Schiene serves both as the base article and as the source of length and rail type.
    /// </summary>
    public Schiene(Schiene p_Schiene) :
      this(
        p_Schiene,
        p_Schiene.Laenge,
        p_Schiene.Schienentyp)
    {
      ;
    }

    /// <summary>
    /// Equal rails have equal base data, which the base hash rests on; ID takes no part, as in
    /// Equals.
    /// </summary>
    public override int GetHashCode()
    {
      return base.GetHashCode();
    }

    public static bool Equals(Schiene p_ObjA, Schiene p_ObjB)
    {
      // The == and != here are BasisArtikel's operators: the null checks reduce to reference
      // tests, while != runs the full base comparison.
      if (p_ObjA == null && p_ObjB == null)
      {
        return true;
      }

      if (p_ObjA == null)
      {
        return false;
      }

      if (p_ObjB == null)
      {
        return false;
      }

      if (p_ObjA != p_ObjB)
      {
        return false;
      }

      if (p_ObjA.Schienentyp != p_ObjB.Schienentyp)
      {
        return false;
      }

      if (p_ObjA.Laenge != p_ObjB.Laenge)
      {
        return false;
      }

      return true;
    }

    public override bool Equals(Object obj)
    {
      return Schiene.Equals(this, obj as Schiene);
    }

    #region IEquatable<Schiene> Members

    public bool Equals(Schiene other)
    {
      return Schiene.Equals(this, other);
    }

    #endregion IEquatable<Schiene> Members
	}
}
