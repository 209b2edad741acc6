/*
 * Declares a contract whose only member returns the IUebersichtM model.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IUebersichtService
  {
    IUebersichtM GetModel();
  }
}
