/*
 * Filters, steps and commits the text typed into a text box inside a numeric up-down control,
 * using the Value, Minimum, Maximum, DecimalPlaces, SmallChange, LargeChange and FormatString
 * members of the owning NumericUpDown. PreviewInput vets each typed piece of text before it
 * reaches the box, PreviewKeyDown turns arrow and page keys into value steps, LostFocus parses,
 * clamps and commits the typed text, and Pasting checks a paste before assigning Value. Each
 * handler finds its up-down by walking up the visual tree from the sender text box with
 * FindParent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Globalization;

namespace omron.controls
{
    public partial class NumericUpDown : Numeric
    {
        /// <summary>
        /// コントロールの初期化を行います。
        /// </summary>
        public NumericUpDown()
        {
            InitializeComponent();
        }

        #region Void Control Events

        /// <summary>
        /// コントロールエディタのPreviewInputイベントが発生したときの処理を記述します。
        /// </summary>
        /// <param name="p_Sender">イベントの発生元のコントロールオブジェクト</param>
        /// <param name="p_E">イベントデータオブジェクト</param>
        void TextBox_PreviewInput(object p_Sender, TextCompositionEventArgs p_E)
        {
            // コントロールを取得
            TextBox control = p_Sender as TextBox;

            // チェック１（無効コントロール)
            if (control == null)
            {
                // Marking the input handled keeps it out of the box, so a sender that is not a
                // TextBox accepts nothing.
                p_E.Handled = true;
                return; 
            }

            // アップダウンコントロールを取得
            NumericUpDown updown = this.FindParent<NumericUpDown>(control);
            
            // チェック４（小数点処理）
            if (p_E.Text.Equals(CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator))
            {
                // At most one separator is allowed, and none when the control shows whole numbers
                // only.
                if (updown.DecimalPlaces == 0 || control.Text.Contains(CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator))
                {
                    p_E.Handled = true;
                    return;
                }

                return;
            }

            // チェック５（正負記号処理）
            else if (p_E.Text.Equals(CultureInfo.CurrentCulture.NumberFormat.NegativeSign))
            {
                // A minus sign is accepted only as the first character, only once, and only when
                // Minimum allows negative values.
                if (control.Text.Contains(CultureInfo.CurrentUICulture.NumberFormat.NegativeSign) || updown.Minimum >= 0 || control.CaretIndex != 0)
                {
                    p_E.Handled = true;
                    return;
                }

                return;
            }

            // チェック２（非数値処理）
            else if (!p_E.Text.All(char.IsNumber))
            {
                // Every remaining character must be a digit; a multi-character composition with
                // any non-digit is rejected whole.
                p_E.Handled = true;
                return;
            }


            // チェック３（小数位処理)
            
            // チェック項目３ｂ（小数位数チェック）
            if (updown.DecimalPlaces == 0)
            {
                return;
            }

            // チェック項目３ｂ－１（小数点記号が入力されていないとき）
            if (!control.Text.Contains(CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator[0]))
            {
                return;
            }
            
            // チェック項目３ｂ－２（小数位数チェック）
            string[] values = control.Text.Split(CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator[0]);

            // More than one separator in the current text makes the split give three or more
            // parts, and the digit is refused.
            if (values.Length != 2)
            {
                p_E.Handled = true;
                return; 
            }

            // The length counted is the fraction already in the box, before the new digit is
            // added; a digit typed into the integer part or over a selection is not counted.
            if (values[1].Length >= updown.DecimalPlaces && control.CaretIndex > values[0].Length && control.SelectionLength == 0)
            {
                // With DecimalPlaces 2, text "3.14" and the caret at 4, the integer part "3" has
                // length 1, so the caret is in the fraction and the fraction is already full; the
                // digit is refused.
                p_E.Handled = true;
                return;
            }
        }

        /// <summary>
        /// コントロールエディタのPreviewKeyDownイベントが発生したときの処理を記述します。
        /// </summary>
        /// <param name="p_Sender">イベントの発生元のコントロールオブジェクト</param>
        /// <param name="p_E">イベントデータオブジェクト</param>
        void TextBox_PreviewKeyDown(object p_Sender, KeyEventArgs p_E)
        {
            // コントロールを取得
            TextBox control = p_Sender as TextBox;

            // チェック１（無効コントロール)
            if (control == null) { return; }

            // チェック２（数値解析
            double value = 0.0;

            // Text that does not parse leaves the key to the text box's normal handling; the
            // handler never marks the key handled.
            if (!double.TryParse(control.Text, NumberStyles.Number, CultureInfo.CurrentUICulture, out value)) { return; }

            // コントロールを取得
            NumericUpDown updown = this.FindParent<NumericUpDown>(control);

            // チェック３（無効コントロール）
            if (updown == null) { return; }

            // 上中下キーが押されたかどうかを取得
            switch (p_E.Key)
            {
                // Up with a modifier other than Shift leaves the value unchanged, yet the clamped
                // value is still written to Value below.
                case Key.Up:

                    // +Largechange
                    if (Keyboard.Modifiers == ModifierKeys.Shift) value += updown.LargeChange;

                    // +Smallchange
                    else if (Keyboard.Modifiers == ModifierKeys.None) value += updown.SmallChange;

                    break;

                case Key.Down:

                    // -Largechange
                    if (Keyboard.Modifiers == ModifierKeys.Shift) value -= updown.LargeChange;

                    // -Smallchange
                    else if (Keyboard.Modifiers == ModifierKeys.None) value -= updown.SmallChange;

                    break;

                case Key.PageUp:
                    // Page keys step by both amounts: with LargeChange 10 and SmallChange 1, a
                    // value of 5 becomes 16.
                    value += (updown.LargeChange + updown.SmallChange);
                    break;

                case Key.PageDown:
                    value -= (updown.LargeChange + updown.SmallChange);
                    break;

                default:
                    // Any other key returns before Value is touched.
                    return;
            }

            // 最大値・最小値を超えていないかをチェック
            if (value < updown.Minimum) value = updown.Minimum;

            // The clamp runs after the step, so with Maximum 100 a value of 95 stepped by 10 is
            // stored as 100.
            if (value > updown.Maximum) value = updown.Maximum;
            
            // 値を更新
            updown.Value = value;
        }

        /// <summary>
        /// コントロールエディタのLostFocusイベントが発生したときの処理を記述します。
        /// </summary>
        /// <param name="p_Sender">イベントの発生元のコントロールオブジェクト</param>
        /// <param name="p_E">イベントデータオブジェクト</param>
        void TextBox_LostFocus(object p_Sender, RoutedEventArgs p_E)
        {
            // コントロールを取得
            TextBox control = p_Sender as TextBox;

            // Unlike PreviewInput, a non-TextBox sender here is simply ignored.
            if (control == null) { return; }

            // アップダウンコントロールを取得
            NumericUpDown updown = this.FindParent<NumericUpDown>(control);

            // 値を解析
            double value = 0.0;

            if (double.TryParse(control.Text, NumberStyles.Number, CultureInfo.CurrentUICulture, out value))
            {
                // 値を更新
                if (value < updown.Minimum) value = updown.Minimum;

                // The same clamp as the key handler, so a typed 250 with Maximum 100 is committed
                // as 100.
                if (value > updown.Maximum) value = updown.Maximum;

                // The previous Value is kept so that DoValueChanged receives both the old and the
                // new number.
                double temp = updown.Value;
                updown.Value = value;

                updown.DoValueChanged(temp, value);
            }
            else
            {
                // 空白の場合は前の値に戻す処理
                if (String.IsNullOrEmpty(control.Text))
                {
                    // Empty text is restored from the current Value in FormatString; text that is
                    // not empty and does not parse is left in the box unchanged.
                    control.Text = updown.Value.ToString(updown.FormatString, CultureInfo.CurrentUICulture);                    
                }
            }
        }

        /// <summary>
        /// コントロールエディタのPastingイベントが発生したときの処理を記述します。
        /// </summary>
        /// <param name="p_Sender">イベントの発生元のコントロールオブジェクト</param>
        /// <param name="e">イベントデータオブジェクト</param>
        private void TextBox_Pasting(object p_Sender, DataObjectPastingEventArgs e)
        {
            // コントロールを取得
            TextBox control = p_Sender as TextBox;

            // チェック１（無効コントロール)
            if (control == null) { return; }

            // チェック２（クリップボードデータ解析）
            bool isText = e.SourceDataObject.GetDataPresent(DataFormats.Text, true);

            // Only pastes that offer text, allowing conversion from other formats, are examined;
            // anything else is left to the default paste.
            if (!isText) { return; }

            string text = e.SourceDataObject.GetData(DataFormats.Text) as string;

            // チェック３（テキストデータ解析）
            if (text == null) { return; }

            // 入力テキストを構築
            string textBuffer = control.Text;
            if (control.SelectionLength > 0)
            {
                textBuffer = textBuffer.Remove(control.SelectionStart, control.SelectionLength);
            }

            // The candidate text is built as the box would look after the paste: the selection is
            // removed, then the clipboard text is inserted at the caret.
            textBuffer = textBuffer.Insert(control.CaretIndex, text);

            // チェック４（テキストデータ解析）
            double value = 0.0;
            
            // This parse uses the default overload rather than NumberStyles.Number with
            // CurrentUICulture as the other handlers do.
            if (!double.TryParse(textBuffer, out value))
            {
                e.CancelCommand();
                return; 
            }

            // アップダウンへのテキストコピー
            NumericUpDown updown = this.FindParent<NumericUpDown>(control);

            // The parsed value is assigned without the Minimum and Maximum clamp used by the other
            // handlers.
            updown.Value = value;

            // The paste command is cancelled even on success, so the clipboard text is never
            // inserted directly; only Value is set.
            e.CancelCommand();
        }

        #endregion
        
        #region Void Construct Function

        /// <summary>
        /// 親クラスのオブジェクトを取得します。
        /// </summary>
        /// <param name="obj">対象のDependencyObject</param>
        /// <returns>親クラスのオブジェクト</returns>
        private T FindParent<T>(DependencyObject obj) where T : DependencyObject
        {
            // 親クラスを取得
            DependencyObject dpParent = obj;

            // The walk starts at obj itself, so obj is returned when it already is a T.
            while(!(dpParent is T)  &&  dpParent != null)
            {
                // 親クラスを取得
                dpParent = VisualTreeHelper.GetParent(dpParent);
            }

            // Reaching the root without a match yields null.
            return dpParent != null ? (T)dpParent : null;
        }
        #endregion

    }
}
