/*
 * Declares saving, loading and getting the IKonfiguration. Saving returns a bool, and p_Loaded
 * defaults to false.
 */
using omron.contracts.data;

namespace omron.contracts.services
{
  public interface IShellService
  {
    bool SaveKonfiguration();
    void LoadKonfiguration(bool p_Loaded = false);
    IKonfiguration GetKonfiguration();
  }
}
