/*
 * Declares a splash contract with a single Show method.
 */
namespace omron.contracts.splash
{
  public interface IShell
  {
    void Show();
  }
}
