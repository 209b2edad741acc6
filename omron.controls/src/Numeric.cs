using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace omron.controls
{
  /// <summary>
  /// Spin box over RangeBase. Value, NewValue and the template's first TextBox are kept in step
  /// through ValueChanged and NewValueChangedCallback.
  /// </summary>
  public class Numeric : RangeBase
  {
    #region Class Properties.
    /// <summary>
    /// Dependency Property
    /// </summary>
    public static readonly DependencyProperty FormatStringProperty =
        DependencyProperty.Register("FormatString", typeof (string), typeof (Numeric),
            new FrameworkPropertyMetadata("F0"));

    /// <summary>
    /// Gets or sets the format string.
    /// </summary>
    /// <value>The format string.</value>
    public string FormatString
    {
      get
      {
        return (string) GetValue(FormatStringProperty);
      }
      set
      {
        SetValue(FormatStringProperty, value);
      }
    }

    /// <summary>
    /// Dependency Property
    /// </summary>
    public static readonly DependencyProperty ButtonsTriggerLargeChangeProperty =
        DependencyProperty.Register("ButtonsTriggerLargeChange", typeof (bool), typeof (Numeric),
            new FrameworkPropertyMetadata(false));

    /// <summary>
    /// Gets or sets a value indicating whether [the buttons toggle the large change instead of the small change].
    /// </summary>
    /// <value>
    ///   <c>true</c> if this instance is buttons toggle large change instead of small change; otherwise, <c>false</c>.
    /// </value>
    public bool ButtonsTriggerLargeChange
    {
      get
      {
        return (bool) GetValue(ButtonsTriggerLargeChangeProperty);
      }
      set
      {
        SetValue(ButtonsTriggerLargeChangeProperty, value);
      }
    }

    /// <summary>
    /// The decimal places
    /// </summary>
    public static readonly DependencyProperty DecimalPlacesProperty =
        DependencyProperty.Register("DecimalPlaces", typeof (int), typeof (Numeric),
            new FrameworkPropertyMetadata(0));

    /// <summary>
    /// Gets or sets the decimal places.
    /// </summary>
    /// <value>The decimal places.</value>
    public int DecimalPlaces
    {
      get
      {
        return (int) GetValue(DecimalPlacesProperty);
      }
      set
      {
        SetValue(DecimalPlacesProperty, value);
      }
    }

    /// <summary>
    /// The new value
    /// </summary>
    public static readonly DependencyProperty NewValueProperty =
        DependencyProperty.Register("NewValue", typeof (string), typeof (Numeric),
            new UIPropertyMetadata(string.Empty, NewValueChangedCallback));

    /// <summary>
    /// Gets or sets the new value.
    /// </summary>
    /// <value>The new value.</value>
    public string NewValue
    {
      get
      {
        return (string) GetValue(NewValueProperty);
      }
      set
      {
        SetValue(NewValueProperty, value);
      }
    }
    #endregion

    #region Command Definition
    /// <summary>
    /// The increment command.
    /// </summary>
    public static readonly RoutedCommand IncrementCommand = new RoutedCommand();

    /// <summary>
    /// The decrement command.
    /// </summary>
    public static readonly RoutedCommand DecrementCommand = new RoutedCommand();
    #endregion

    #region Constructors
    /// <summary>
    /// Initializes the <see cref="Numeric" /> class.
    /// </summary>
    static Numeric()
    {
      // We set the default style key to that of this class.  This effectively makes this class use 
      // the template for this class.
      DefaultStyleKeyProperty.OverrideMetadata(typeof (Numeric),
          new FrameworkPropertyMetadata(typeof (Numeric)));

      // The default sits just above Minimum, so Decrement starts enabled. With "F0" it displays as
      // "0", and OnApplyTemplate then stores the parsed 0 back into Value.
      ValueProperty.OverrideMetadata(typeof (Numeric), new FrameworkPropertyMetadata(double.Epsilon));
      SmallChangeProperty.OverrideMetadata(typeof (Numeric), new FrameworkPropertyMetadata(1d));
      LargeChangeProperty.OverrideMetadata(typeof (Numeric), new FrameworkPropertyMetadata(1d));
      MinimumProperty.OverrideMetadata(typeof (Numeric), new FrameworkPropertyMetadata(0d));
      MaximumProperty.OverrideMetadata(typeof (Numeric), new FrameworkPropertyMetadata(100d));
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="Numeric"/> class.
    /// </summary>
    public Numeric()
    {
      // Every loaded instance subscribes to the shared static event, so one ChangeCulture call
      // refreshes all of them; loading again also shows a culture changed while unloaded.
      Loaded += (p_Sender, p_E) =>
      {
        OnCultureChanged -= NumericOnOnCultureChanged;
        OnCultureChanged += NumericOnOnCultureChanged;
        NumericOnOnCultureChanged();
      };
      Unloaded += (p_Sender, p_E) => OnCultureChanged -= NumericOnOnCultureChanged;
      ValueChanged += NumericUpDownValueChanged;
      // The bindings live on the control itself, so the commands work for any element inside it
      // that routes them up.
      CommandBinding incrementValueCommandBinding = new CommandBinding(IncrementCommand, IncrementExecuted, IncrementCanExecute);
      CommandBinding decrementValueCommandBinding = new CommandBinding(DecrementCommand, DecrementExecuted, DecrementCanExecute);

      CommandBindings.Add(incrementValueCommandBinding);
      CommandBindings.Add(decrementValueCommandBinding);
    }
    #endregion
    /// <summary>
    /// The on culture changed
    /// </summary>
    private static event Action OnCultureChanged;

    /// <summary>
    /// Changes the culture.
    /// </summary>
    public static void ChangeCulture()
    {
      // Copied to a local so the null check and the call use the same delegate.
      Action handler = OnCultureChanged;
      if (handler != null) handler();
    }

    /// <summary>
    /// Numerics the on culture changed.
    /// </summary>
    private void NumericOnOnCultureChanged()
    {
      // Before the template is applied there is no TextBox, and the refresh does nothing.
      TextBox tb = GetChild<TextBox>(this);
      if (tb == null) return;

      // Only the displayed text is re-formatted. Value and NewValue are left as they were.
      tb.Text = Value.ToString(FormatString, CultureInfo.CurrentUICulture);
    }

    /// <summary>
    /// News the value changed callback.
    /// </summary>
    /// <param name="p_DependencyObject">The d.</param>
    /// <param name="p_DependencyPropertyChangedEventArgs">The <see cref="DependencyPropertyChangedEventArgs" /> instance containing the event data.</param>
    private static void NewValueChangedCallback(DependencyObject p_DependencyObject,
        DependencyPropertyChangedEventArgs p_DependencyPropertyChangedEventArgs)
    {
      Numeric numeric = p_DependencyObject as Numeric;
      if (numeric == null) return;

      double value;

      // Text that does not parse is ignored and Value keeps its old number. A parsed number goes
      // through RangeBase coercion, so 100.5 with Maximum 100 ends as 100.
      if (double.TryParse(numeric.NewValue, NumberStyles.Number, CultureInfo.CurrentUICulture, out value))
      {
        numeric.Value = value;
      }
    }

    /// <summary>
    /// Called when [value changed].
    /// </summary>
    /// <param name="p_OldValue">The old value.</param>
    /// <param name="p_NewValue">The new value.</param>
    public void DoValueChanged(double p_OldValue, double p_NewValue)
    {
      // Raises ValueChanged with the given pair, which re-formats the text from the current Value,
      // not from p_NewValue.
      OnValueChanged(p_OldValue, p_NewValue);
    }

    /// <summary>
    /// Numerics the up down value changed.
    /// </summary>
    /// <param name="p_Sender">The p_ sender.</param>
    /// <param name="p_E">The <see cref="RoutedPropertyChangedEventArgs{System.Double}"/> instance containing the event data.</param>
    private void NumericUpDownValueChanged(object p_Sender, RoutedPropertyChangedEventArgs<double> p_E)
    {
      TextBox tb = GetChild<TextBox>(this);
      if (tb == null) return;

      // When the text box is bound, the value is passed through the binding's converter first. Any
      // failure, such as no converter or a result that is not a double, falls back to plain
      // formatting.
      if (BindingOperations.IsDataBound(tb, TextBox.TextProperty))
      {
        try
        {
          Binding binding = BindingOperations.GetBinding(tb, TextBox.TextProperty);

          // Convert the back value to make sure it's a valid input value and then re-convert the number
          // to its string equivalent for the value that is being passed to the binding.
          var convertedValue = (double)binding.Converter.Convert(Value, null, binding.ConverterParameter, binding.ConverterCulture);
          string convVal = convertedValue.ToString(FormatString, CultureInfo.CurrentUICulture);
          tb.Text = convVal;
          // NewValueChangedCallback parses this text back into Value. A rounded display therefore
          // pulls Value to it: 1.6 with "F0" shows "2", Value becomes 2, and the second pass
          // produces the same "2" and stops.
          NewValue = convVal;
        }
        catch
        {
          // this is a bad value but the conversion was not correct so let's make sure we convert back to a string.
          string convVal = Value.ToString(FormatString, CultureInfo.CurrentUICulture);
          tb.Text = convVal;
          NewValue = convVal;
        }
      }
      else
      {
        string convVal = Value.ToString(FormatString, CultureInfo.CurrentUICulture);
        tb.Text = convVal;
        NewValue = convVal;
      }
    }

    /// <summary>
    /// When overridden in a derived class, is invoked whenever application code or internal processes (such as a rebuilding layout pass) call <see cref="M:System.Windows.Controls.Control.ApplyTemplate"/>. In simplest terms, this means the method is called just before a UI element displays in an application. For more information, see Remarks.
    /// </summary>
    public override void OnApplyTemplate()
    {
      base.OnApplyTemplate();

      var tb = GetChild<TextBox>(this);
      if (tb == null) return;
      double initVal = 0;
      // Round-trips Value through FormatString so Value matches the displayed precision. For
      // example, 2.345 with "F1" becomes "2.3", then 2.3. If the formatted text cannot be parsed
      // under NumberStyles.Number, Value and the text box are left unchanged.
      if (double.TryParse((Value.ToString(FormatString, CultureInfo.CurrentUICulture.NumberFormat)),
        NumberStyles.Number, CultureInfo.CurrentUICulture.NumberFormat, out initVal))
      {
        SetValue(ValueProperty, initVal);
        tb.Text = initVal.ToString(FormatString, CultureInfo.CurrentUICulture.NumberFormat);
      }

    }

    /// <summary>
    /// Increments the can execute.
    /// </summary>
    /// <param name="p_Sender">The p_ sender.</param>
    /// <param name="p_E">The <see cref="System.Windows.Input.CanExecuteRoutedEventArgs"/> instance containing the event data.</param>
    private void IncrementCanExecute(object p_Sender, CanExecuteRoutedEventArgs p_E)
    {
      // Disables increment at Maximum. This relies on coercion keeping Value from going above it.
      p_E.CanExecute = (Value < Maximum);
    }

    /// <summary>
    /// Increments the executed.
    /// </summary>
    /// <param name="p_Sender">The p_ sender.</param>
    /// <param name="p_E">The <see cref="System.Windows.Input.ExecutedRoutedEventArgs"/> instance containing the event data.</param>
    private void IncrementExecuted(object p_Sender, ExecutedRoutedEventArgs p_E)
    {
      // Only the text is produced here. Clamping to the range happens when NewValueChangedCallback
      // assigns Value.
      NewValue = (Value + (ButtonsTriggerLargeChange ? LargeChange : SmallChange)).ToString(FormatString, CultureInfo.CurrentUICulture);
    }

    /// <summary>
    /// Decrements the can execute.
    /// </summary>
    /// <param name="p_Sender">The p_ sender.</param>
    /// <param name="e">The <see cref="System.Windows.Input.CanExecuteRoutedEventArgs" /> instance containing the event data.</param>
    private void DecrementCanExecute(object p_Sender, CanExecuteRoutedEventArgs e)
    {
      e.CanExecute = (Value > Minimum);
    }

    /// <summary>
    /// Decrements the executed.
    /// </summary>
    /// <param name="p_Sender">The p_ sender.</param>
    /// <param name="p_E">The <see cref="System.Windows.Input.ExecutedRoutedEventArgs"/> instance containing the event data.</param>
    private void DecrementExecuted(object p_Sender, ExecutedRoutedEventArgs p_E)
    {
      NewValue = (Value - (ButtonsTriggerLargeChange ? LargeChange : SmallChange)).ToString(CultureInfo.CurrentUICulture);
    }

    /// <summary>
    /// Gets the textbox child of the UIElement.
    /// </summary>
    /// <typeparam name="T"></typeparam>
    /// <param name="p_Parent">The p_ parent.</param>
    /// <returns></returns>
    private T GetChild<T>(DependencyObject p_Parent) where T : DependencyObject
    {
      // Depth-first search that tests each child before descending into it. It returns the first
      // match in visual-tree order, or null.
      int count = VisualTreeHelper.GetChildrenCount(p_Parent);
      for (int i = 0; i < count; i++)
      {
        DependencyObject doChild = VisualTreeHelper.GetChild(p_Parent, i);
        if (doChild is T)
        {
          return (T)doChild;
        }
        T found = GetChild<T>(doChild);
        if (found != null) return found;
      }
      return null;
    }

  }
}
