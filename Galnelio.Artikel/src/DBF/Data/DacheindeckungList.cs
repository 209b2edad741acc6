/*
 * List of Dacheindeckung entries whose Clone builds a new DacheindeckungList from this one through
 * the base list's copy constructor, so the clone keeps this type.
 */
using Galnelio.Common.Base;
using Galnelio.Common.Data;
using Galnelio.Typ;

namespace Galnelio.Artikel.DBF.Data
{
  public class DacheindeckungList : List<Dacheindeckung>
  {
    public DacheindeckungList()
    {
      ;
    }

    public DacheindeckungList(DacheindeckungList p_Dacheindeckung) :
      base(p_Dacheindeckung)
    {
      ;
    }

    #region ICloneable Members

    public override object Clone()
    {
      return new DacheindeckungList(this);
    }

    #endregion ICloneable Members
  }
}
