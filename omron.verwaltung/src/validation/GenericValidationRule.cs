/*
 * Adapts an IValidationRule to a WPF ValidationRule. Validate forwards the value and copies the
 * boolean result and the out message into a ValidationResult.
 */
using System.Globalization;
using System.Windows.Controls;
using omron.contracts.validation;

namespace omron.verwaltung.validation
{
   /// <summary>
   /// Verwendet IValidationRule in einem ValidationRule
   /// </summary>
   public class GenericValidationRule : ValidationRule
   {
      #region Fields (1) 

      private readonly IValidationRule m_Rule;

      #endregion Fields 

      #region Constructors (1) 

      public GenericValidationRule(IValidationRule p_Rule)
      {
         m_Rule = p_Rule;
         ValidatesOnTargetUpdated = true;
         // At CommittedValue, WPF passes the BindingExpression instead of the raw value. That is
         // why the attribute rules read the property off its DataItem.
         ValidationStep = ValidationStep.CommittedValue;
      }

      #endregion Constructors 

      #region Methods (1) 

      // Public Methods (1) 

      public override ValidationResult Validate(object p_Value, CultureInfo p_CultureInfo)
      {
         string l_Message;
         bool l_Valid = m_Rule.Validate(p_Value, out l_Message);
         ValidationResult l_Result = new ValidationResult(l_Valid, l_Message);
         return l_Result;
      }

      #endregion Methods 
   }
}
