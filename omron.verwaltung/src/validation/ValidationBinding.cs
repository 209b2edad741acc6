/*
 * Markup extension that returns the wrapped binding and also attaches the validation attributes of
 * the bound view-model property as rules. ProvideValue hooks the target element's
 * DataContextChanged and applies a ControlTemplate resource keyed ValidationTemplate as its error
 * template. When the data context changes, the handler looks up the property named by the binding
 * path on the new context and wraps each IValidationRule attribute in a GenericValidationRule.
 */
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using omron.contracts.validation;

namespace omron.verwaltung.validation
{
   /// <summary>
   /// Markup-Extension, hilfreich zur Darstellung von Validierungsfehlern
   /// </summary>
   public class ValidationBinding : BindingDecoratorBase
   {
      #region Constructors (1) 

      public ValidationBinding()
         : base()
      {
         // PropertyChanged makes the source, and so the validation, update on every change of the
         // target rather than on focus loss.
         Binding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
      }

      #endregion Constructors 

      #region Methods (3) 

      // Public Methods (1) 

      public override object ProvideValue(System.IServiceProvider p_Provider)
      {
         object l_Ret = base.ProvideValue(p_Provider);
         DependencyObject l_TargetObject;
         DependencyProperty l_TargetProp;
         if (TryGetTargetItems(p_Provider, out l_TargetObject, out l_TargetProp))
         {
            FrameworkElement l_TargetElement = l_TargetObject as FrameworkElement;
            if (l_TargetElement != null)
            {
               // Rules are added only through this handler, so a target that is not a
               // FrameworkElement gets no attribute rules.
               l_TargetElement.DataContextChanged += DataContextChanged;
               ControlTemplate l_Resource = l_TargetElement.TryFindResource("ValidationTemplate") as ControlTemplate;
               if (l_Resource != null)
               {
                  Validation.SetErrorTemplate(l_TargetElement, l_Resource);
               }
            }
         }
         return l_Ret;
      }

      #endregion Methods 

      #region Eventhandling (1) 

      private void DataContextChanged(object p_Sender, DependencyPropertyChangedEventArgs p_E)
      {
         object l_DataContext = p_E.NewValue;
         if (l_DataContext != null)
         {
            PropertyInfo l_PropertyInfo = l_DataContext.GetType().GetProperty(Binding.Path.Path);
            if (l_PropertyInfo != null)
            {
               // GetCustomAttributes(true) also returns attributes inherited from base
               // declarations of the property.
               var l_CustomAttributes = l_PropertyInfo.GetCustomAttributes(true).Where(a => a is IValidationRule);
               foreach (IValidationRule l_Attribute in l_CustomAttributes)
               {
                  ValidationRules.Add(new GenericValidationRule(l_Attribute));
               }
            }
         }
      }

      #endregion Eventhandling 
   }
}
