/*
 * Rejects a value whose string form is null or empty, taking the error text from the localization
 * resources by ErrorKey.
 */
using System;
using System.Reflection;
using System.Windows.Data;
using omron.contracts.validation;

namespace omron.verwaltung.validation
{
   /// <summary>
   /// Prüft ob der zugewiesene String einen Wert hat
   /// </summary>
   public class RequiredStringAttribute : Attribute, IValidationRule
   {
      #region Properties (1) 

      public string ErrorKey { get; set; }

      #endregion Properties 

      #region Constructors (1) 

      public RequiredStringAttribute()
      {
         ErrorKey = string.Empty;
      }

      #endregion Constructors 

      #region Methods (1) 

      // Public Methods (1) 

      public bool Validate(object p_Value, out string p_ErrorMessage)
      {
         object l_StringToCheck = p_Value;
         // For a BindingExpression, the value is read by reflection from the bound object's
         // property named by the binding path. A path with no such property fails with an empty
         // message.
         if (p_Value is BindingExpression)
         {
            BindingExpression l_BindingExpression = p_Value as BindingExpression;
            string l_Path = l_BindingExpression.ParentBinding.Path.Path;
            PropertyInfo l_PropertyInfo = l_BindingExpression.DataItem.GetType().GetProperty(l_Path);
            if (l_PropertyInfo == null)
            {
               p_ErrorMessage = string.Empty;
               return false;
            }
            l_StringToCheck = l_PropertyInfo.GetValue(l_BindingExpression.DataItem, null);
         }
         // l_Valid is true when the value is empty, so the result is inverted. Empty input returns
         // false with the resource message, while "abc" returns true with an empty message.
         bool l_Valid = string.IsNullOrEmpty(Convert.ToString(l_StringToCheck));
         p_ErrorMessage = l_Valid ? localization.Resources.ResourceManager.GetString(ErrorKey) : string.Empty;
         return !l_Valid;
      }

      #endregion Methods 
   }
}
