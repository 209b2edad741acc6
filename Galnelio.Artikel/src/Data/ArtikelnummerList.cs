/*
 * Serializable list of Artikelnummer values whose Clone returns a new ArtikelnummerList filled
 * through the base list's copy constructor, keeping the derived type.
 */
using System;
using Galnelio.Common.Base;
using Galnelio.Artikel.Data;
using Galnelio.Typ;
using Galnelio.Common.Data.DB;

namespace Galnelio.Artikel.Data
{
  [Serializable]
  public class ArtikelnummerList : List<Artikelnummer>
  {
    public ArtikelnummerList()
    {
    }

    public ArtikelnummerList(ArtikelnummerList p_ArtikelnummerList) :
      base(p_ArtikelnummerList)
    {
    }

    #region ICloneable Members

    public override object Clone()
    {
      return new ArtikelnummerList(this);
    }

    #endregion ICloneable Members
  }
}
