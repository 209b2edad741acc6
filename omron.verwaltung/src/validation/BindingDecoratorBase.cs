/*
 * Acts as a XAML markup extension standing in for a Binding. Each property reads or writes the
 * same property of one inner Binding, and ProvideValue returns what that Binding provides. Derived
 * classes can call TryGetTargetItems to learn which dependency object and property the extension
 * is applied to.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;

namespace omron.verwaltung.validation
{
   /// <summary>
   /// Markup-Extension, die ein Binding kapselt: die Eigenschaften werden an das innere Binding
   /// weitergereicht, abgeleitete Klassen ergänzen es (z. B. um Validierungsregeln).
   /// </summary>
   [MarkupExtensionReturnType(typeof(object))]
   public abstract class BindingDecoratorBase : MarkupExtension
   {
      private Binding m_Binding = new Binding();

      /// <summary>
      /// Das gekapselte Binding.
      /// </summary>
      [Browsable(false)]
      public Binding Binding
      {
         get { return m_Binding; }
         // Replacing the inner Binding drops everything set through the other properties so far,
         // including added validation rules, so it has to be assigned before them.
         set { m_Binding = value; }
      }

      public PropertyPath Path
      {
         get { return m_Binding.Path; }
         set { m_Binding.Path = value; }
      }

      public BindingMode Mode
      {
         get { return m_Binding.Mode; }
         set { m_Binding.Mode = value; }
      }

      public UpdateSourceTrigger UpdateSourceTrigger
      {
         get { return m_Binding.UpdateSourceTrigger; }
         set { m_Binding.UpdateSourceTrigger = value; }
      }

      public IValueConverter Converter
      {
         get { return m_Binding.Converter; }
         set { m_Binding.Converter = value; }
      }

      public string StringFormat
      {
         get { return m_Binding.StringFormat; }
         set { m_Binding.StringFormat = value; }
      }

      public string ElementName
      {
         get { return m_Binding.ElementName; }
         set { m_Binding.ElementName = value; }
      }

      public object Source
      {
         get { return m_Binding.Source; }
         set { m_Binding.Source = value; }
      }

      public bool ValidatesOnDataErrors
      {
         get { return m_Binding.ValidatesOnDataErrors; }
         set { m_Binding.ValidatesOnDataErrors = value; }
      }

      public bool NotifyOnValidationError
      {
         get { return m_Binding.NotifyOnValidationError; }
         set { m_Binding.NotifyOnValidationError = value; }
      }

      /// <summary>
      /// Die Validierungsregeln des gekapselten Bindings.
      /// </summary>
      public Collection<ValidationRule> ValidationRules
      {
         // There is only a getter, because rules are added straight into the current inner
         // Binding's own collection.
         get { return m_Binding.ValidationRules; }
      }

      /// <summary>
      /// Liefert den Wert des gekapselten Bindings.
      /// </summary>
      public override object ProvideValue(IServiceProvider p_Provider)
      {
         // The result is that of the inner Binding, so the extension behaves in XAML like the
         // binding it wraps.
         return m_Binding.ProvideValue(p_Provider);
      }

      /// <summary>
      /// Ermittelt Zielobjekt und Zieleigenschaft der Markup-Extension.
      /// </summary>
      /// <returns>True, wenn beide ermittelt werden konnten.</returns>
      protected virtual bool TryGetTargetItems(IServiceProvider p_Provider, out DependencyObject p_Target, out DependencyProperty p_Property)
      {
         // Both out values are cleared first, so every early return leaves them null.
         p_Target = null;
         p_Property = null;
         if (p_Provider == null)
         {
            return false;
         }
         IProvideValueTarget l_Service = p_Provider.GetService(typeof(IProvideValueTarget)) as IProvideValueTarget;
         if (l_Service == null)
         {
            return false;
         }
         p_Target = l_Service.TargetObject as DependencyObject;
         p_Property = l_Service.TargetProperty as DependencyProperty;
         // The target may already be set while the result is false, namely when the target
         // property is not a DependencyProperty.
         return p_Target != null && p_Property != null;
      }
   }
}
