/*
 * Declares control of the help window: clearing it, adding IHilfeNachricht entries, toggling
 * visibility and setting the window up. It also builds the message view models shown there. Plain,
 * extended and multi messages are themselves IHilfeNachricht, so their results can go straight to
 * AddNachricht. An extended message is built from a header message and a content message, and a
 * multi message from any sequence of messages.
 */
using System.Windows;
using System.Windows.Media;
using System.Resources;
using omron.contracts.antwort;
using omron.contracts.viewmodels;
using omron.contracts.data;

namespace omron.contracts.services
{
  public interface IHilfeFensterService
  {
    void Clear();
    void AddNachricht(IHilfeNachricht p_HilfeNachricht);
    void ToggleVisibility();
    void InitWindow();
    /// <summary>
    /// Only the text key is required. The defaults are a null ResourceManager, font size 12, left
    /// alignment, wrapping, a null Foreground, a default FontWeight and a Thickness of zero on all
    /// sides.
    /// </summary>
    IAntwortObjekt<IHilfeNachrichtVm> ConstructNachricht(string p_TextKey,
                                                         ResourceManager p_ResourceManager = null,
                                                         double p_FontSize = 12,
                                                         TextAlignment p_TextAlignment = TextAlignment.Left,
                                                         TextWrapping p_TextWrapping = TextWrapping.Wrap,
                                                         Brush p_Foreground = null,
                                                         FontWeight p_FontWeight = new FontWeight(),
                                                         Thickness p_Margin = default(Thickness));
    IAntwortObjekt<IExtendedHilfeNachrichtVm> ConstructExtendedNachricht(IHilfeNachrichtVm p_Header,
                                                                         IHilfeNachrichtVm p_Content,
                                                                         string p_Icon = "");

    IAntwortObjekt<ISpacerHilfeNachrichtVm> ConstructSpacerNachricht(double p_FontSize = 12);

    /// <summary>
    /// Takes any IEnumerable of messages. Because IMultiHilfeNachrichtVm is itself an
    /// IHilfeNachricht, multi messages can be nested inside each other.
    /// </summary>
    IAntwortObjekt<IMultiHilfeNachrichtVm> ConstructMultiHilfeNachricht(
      System.Collections.Generic.IEnumerable<IHilfeNachricht> p_Nachrichten);
  }
}
