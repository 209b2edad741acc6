/*
 * A screw is an article with no fields of its own, so its equality is the base comparison, which
 * also requires both objects to share the same runtime type.
 */
using Galnelio.Common.Data;
using Galnelio.Common.Data.DB;
using Galnelio.Common.Interface;
using Galnelio.Typ;
using System;
using Galnelio.Artikel.Data;
namespace Galnelio.Artikel
{
	public class Schraube : BasisArtikel, IEquatable<Schraube>, ICloneable
	{
    public Schraube()
    {
      ;
    }

    public Schraube(Schraube p_Schraube) :
      base(p_Schraube)
    {
      ;
    }

    #region Equatable
    public static bool Equals(Object p_ObjA, Object p_ObjB)
    {
      if (!BasisArtikel.Equals(p_ObjA, p_ObjB))
      {
        return false;
      }
      return (p_ObjA is Schraube) ? true : true;
    }

    /// <summary>
    /// obj is handed on unconverted; an object of another type fails the base type check.
    /// </summary>
    public override bool Equals(Object obj)
    {
      return Schraube.Equals(this, obj);
    }

    #endregion Equatable

    #region IEquatable<Schraube> Members

    public bool Equals(Schraube other)
    {
      return Schraube.Equals(this, other);
    }

    /// <summary>
    /// Hashes the whole Artikelnummer rather than its SolS number as the base does, and throws
    /// NullReferenceException when Artikelnummer is null.
    /// </summary>
    public override int GetHashCode()
    {
      return Artikelnummer.GetHashCode();
    }

    #endregion IEquatable<Schraube> Members
	}
}
