/*
 * Declares a bindable single help message with WPF text styling: font size and weight, alignment,
 * decorations, wrapping, margin and a foreground brush.
 */
using System.ComponentModel;
using System.Resources;
using System.Windows;
using System.Windows.Media;
using omron.contracts.data;

namespace omron.contracts.viewmodels
{
  public interface IHilfeNachrichtVm : INotifyPropertyChanged, IHilfeNachricht
  {
    /// <summary>
    /// Text has only a getter, while TextKey and ResourceManager can be set. This matches
    /// ConstructNachricht, which takes a text key and an optional ResourceManager, not the text
    /// itself.
    /// </summary>
    string TextKey { get; set; }
    ResourceManager ResourceManager { get; set; }
    string Text { get; }
    double FontSize { get; set; }
    FontWeight FontWeight { get; set; }
    TextAlignment TextAlignment { get; set; }
    TextDecorationCollection TextDecoration { get; set; }
    TextWrapping TextWrapping { get; set; }
    Thickness Margin { get; set; }
    Brush Foreground { get; set; }
  }
}
