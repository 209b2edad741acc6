/*
 * Declares a contract that returns the IPvModulBearbeitenM model and takes it back together with a
 * bool p_Speichern.
 */
using omron.contracts.models;

namespace omron.contracts.services
{
  public interface IPvModulBearbeitenService
  {
    IPvModulBearbeitenM GetModel();
    void SetModel(IPvModulBearbeitenM p_PvModulBearbeitenM, bool p_Speichern);
  }
}
