using System;
using System.Globalization;
using System.Reflection;
using System.Threading;
using System.Windows.Data;
using omron.contracts.validation;

namespace omron.verwaltung.validation
{
   /// <summary>
   /// Prüft ob der zugewiesene String zu einer Zahl konvertiert werden kann
   /// und optional ob er zwischen einem Minimum- und Maximumwert liegt
   /// </summary>
   public class LimitedNumberAttribute : Attribute, IValidationRule
   {
      #region Properties (3) 

      public double MinValue { get; set; }

      public double MaxValue { get; set; }

      public string ErrorKey { get; set; }

      #endregion Properties 

      #region Constructors (1) 

      public LimitedNumberAttribute()
      {
         // double.MinValue and double.MaxValue act as "no bound": each range check below runs only
         // when its property was set to something else.
         MinValue = double.MinValue;
         MaxValue = double.MaxValue;
         ErrorKey = string.Empty;
      }

      #endregion Constructors 

      #region Methods (1) 

      // Public Methods (1) 

      public bool Validate(object p_Value, out string p_ErrorMessage)
      {
         object l_StringToCheck = p_Value;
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
            // The value is read from the source property, i.e. the committed value rather than the
            // typed text.
            l_StringToCheck = l_PropertyInfo.GetValue(l_BindingExpression.DataItem, null);
         }
         double l_Value;
         // Parsing uses the UI culture's number format, so separators follow the chosen language.
         // With de-DE, "1.234,5" parses as 1234.5; NumberStyles.Number allows a sign, a decimal
         // point and group separators. Convert.ToString turns null into an empty string, so a
         // null value counts as invalid.
         bool l_Valid = double.TryParse(Convert.ToString(l_StringToCheck), NumberStyles.Number, Thread.CurrentThread.CurrentUICulture.NumberFormat, out l_Value);
         if (l_Valid && Math.Abs(MinValue - double.MinValue) > double.Epsilon)
         {
            l_Valid = l_Value >= MinValue;
         }
         if (l_Valid && Math.Abs(MaxValue - double.MaxValue) > double.Epsilon)
         {
            l_Valid = l_Value <= MaxValue;
         }
         p_ErrorMessage = l_Valid ? string.Empty : localization.Resources.ResourceManager.GetString(ErrorKey);
         return l_Valid;
      }

      #endregion Methods 
   }
}
