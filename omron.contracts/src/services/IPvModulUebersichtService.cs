/*
 * Declares the module overview contract. Besides its model, it holds an edited IPvModulM together
 * with a nullable result, which defaults to null, and it checks a module through
 * UeberpruefeEigenesModul.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IPvModulUebersichtService
  {
    IPvModulUebersichtM GetModel();
    void SetBearbeitetesModel(IPvModulM p_PvModul, bool? p_Result = null);
    IPvModulM GetBearbeitetesModel();
    bool? GetModulBearbeitenResult();
    bool UeberpruefeEigenesModul(IPvModulM p_Modul);
  }
}
