/*
 * Declares a contract whose only member returns the IHilfeM model.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IHilfeService
  {
    IHilfeM GetModel();
  }
}
