// Nur für die Tests unter Mono, Ergänzung zu omron.generator/tests/WpfStandIns.cs (hier eingebunden): die übrigen
// WPF-Typen, die die ViewModels und das Hilfefenster dieses Moduls laden, unter ihren WPF-Namen. MitteilungTests
// leitet PresentationCore und PresentationFramework auf diese Assembly um. Ein Fenster merkt sich Lage, Größe und
// Sichtbarkeit (Show/Hide/Close wie in WPF, Close fragt Closing), angezeigt wird nichts; LoadComponent lädt kein XAML.
using System.ComponentModel;
using System.Globalization;
using System.Windows.Media;

namespace System.Windows
{
    /// <summary>
    /// Visible is the first member, so a default Visibility is Visible; that is why Window sets
    /// Collapsed explicitly.
    /// </summary>
    public enum Visibility { Visible, Hidden, Collapsed }

    public enum TextAlignment { Left, Right, Center, Justify }

    public enum TextWrapping { WrapWithOverflow, NoWrap, Wrap }

    public struct FontWeight
    {
        private int m_Gewicht;
        internal static FontWeight Aus(int p_Gewicht) { return new FontWeight { m_Gewicht = p_Gewicht }; }
        /// <summary>
        /// Only a weight of 700 prints as "Bold"; 400 and the default weight of 0 both print
        /// "Normal".
        /// </summary>
        public override string ToString() { return m_Gewicht == 700 ? "Bold" : "Normal"; }
    }

    public static class FontWeights
    {
        public static FontWeight Normal { get { return FontWeight.Aus(400); } }
        public static FontWeight Bold { get { return FontWeight.Aus(700); } }
    }

    public struct Thickness
    {
        public Thickness(double p_Rand) : this(p_Rand, p_Rand, p_Rand, p_Rand) { }
        /// <summary>
        /// Calling this() first initializes the struct, which older C# compilers require before
        /// auto-properties of a struct can be assigned in a constructor.
        /// </summary>
        public Thickness(double p_Links, double p_Oben, double p_Rechts, double p_Unten) : this()
        {
            Left = p_Links; Top = p_Oben; Right = p_Rechts; Bottom = p_Unten;
        }
        public double Left { get; set; }
        public double Top { get; set; }
        public double Right { get; set; }
        public double Bottom { get; set; }
    }

    public class TextDecorationCollection { }

    public class UIElement
    {
        public Visibility Visibility { get; set; }
        /// <summary>
        /// Hidden and Collapsed both count as not visible.
        /// </summary>
        public bool IsVisible { get { return Visibility == Visibility.Visible; } }
    }

    public class FrameworkElement : UIElement
    {
        public double Width { get; set; }
        public double Height { get; set; }
        // Ohne Layout ist die gezeigte Höhe die gesetzte.
        public double ActualHeight { get { return Height; } }
        public object DataContext { get; set; }
    }

    public class Window : FrameworkElement
    {
        /// <summary>
        /// New windows start collapsed, so nothing is visible until Show is called.
        /// </summary>
        public Window() { Visibility = Visibility.Collapsed; }
        public double Left { get; set; }
        public double Top { get; set; }
        public ImageSource Icon { get; set; }
        public event CancelEventHandler Closing;
        public void Show() { Visibility = Visibility.Visible; }
        /// <summary>
        /// Hide uses Hidden, not Collapsed, which is what the window holds after a Close that goes
        /// through.
        /// </summary>
        public void Hide() { Visibility = Visibility.Hidden; }
        public void Close()
        {
            // A Closing handler can set Cancel; then the visibility stays as it was. The window is
            // never disposed, so Show works again after a Close.
            var l_Args = new CancelEventArgs();
            if (Closing != null) Closing(this, l_Args);
            if (!l_Args.Cancel) Visibility = Visibility.Collapsed;
        }
    }

    public class Application
    {
        /// <summary>
        /// Each new Application replaces Current, so the one made last by Starte is the one the
        /// modules see.
        /// </summary>
        public Application() { Current = this; }
        public static Application Current { get; private set; }
        public Window MainWindow { get; set; }
        /// <summary>
        /// An empty body means InitializeComponent loads no XAML, and the views keep only what
        /// their constructors set.
        /// </summary>
        public static void LoadComponent(object p_Komponente, Uri p_Ort) { }
    }
}

namespace System.Windows.Media
{
    public abstract class ImageSource { }

    public static class Brushes
    {
        /// <summary>
        /// Each brush is created once and the same instance is returned on every get, so
        /// comparisons against Brushes.Red or Brushes.Green see one object.
        /// </summary>
        private static readonly SolidColorBrush s_Black = new SolidColorBrush(Color.FromRgb(0, 0, 0));
        private static readonly SolidColorBrush s_Red = new SolidColorBrush(Colors.Red);
        private static readonly SolidColorBrush s_Green = new SolidColorBrush(Color.FromRgb(0, 128, 0));
        private static readonly SolidColorBrush s_Transparent = new SolidColorBrush(new Color { A = 0, R = 255, G = 255, B = 255 });
        public static SolidColorBrush Black { get { return s_Black; } }
        public static SolidColorBrush Red { get { return s_Red; } }
        public static SolidColorBrush Green { get { return s_Green; } }
        public static SolidColorBrush Transparent { get { return s_Transparent; } }
    }

    public static class ColorConverter
    {
        // "#RRGGBB" oder "#AARRGGBB".
        public static object ConvertFromString(string p_Wert)
        {
            // Example "#FF8000": the trimmed "FF8000" parses to 0xFF8000, a 7-character input gets
            // alpha 0xFF added to give 0xFFFF8000, and the shifts give A 255, R 255, G 128, B 0.
            uint l_Zahl = uint.Parse(p_Wert.TrimStart('#'), NumberStyles.HexNumber);
            if (p_Wert.Length == 7) l_Zahl |= 0xFF000000;
            return new Color { A = (byte)(l_Zahl >> 24), R = (byte)(l_Zahl >> 16), G = (byte)(l_Zahl >> 8), B = (byte)l_Zahl };
        }
    }
}
