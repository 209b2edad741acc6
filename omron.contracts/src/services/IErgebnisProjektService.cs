/*
 * Declares a contract that hands out the IErgebnisProjektM model and calculates its IErtragM,
 * wrapped in an IAntwortObjekt.
 */
using omron.contracts.antwort;
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IErgebnisProjektService
  {
    IErgebnisProjektM GetModel();

    IAntwortObjekt<IErtragM> CalculateErtrag();
  }
}
