/*
 * Declares a contract whose only member returns the IErgebnisM model.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IErgebnisService
  {
    IErgebnisM GetModel();
  }
}
