/*
 * Declares a contract whose only member returns the IModulverwaltungM model.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IModulverwaltungService
  {
    IModulverwaltungM GetModel();
  }
}
