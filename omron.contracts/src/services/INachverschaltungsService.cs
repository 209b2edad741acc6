/*
 * Declares a contract whose only member returns the INachverschaltungM model.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface INachverschaltungsService
  {
    INachverschaltungM GetModel();
  }
}
