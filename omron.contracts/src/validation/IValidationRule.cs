/*
 * Declares a validation contract: Validate returns a bool and hands back an error message through
 * an out parameter.
 */
namespace omron.contracts.validation
{
  public interface IValidationRule
  {
    bool Validate(object p_Value, out string p_ErrorMessage);
  }
}
