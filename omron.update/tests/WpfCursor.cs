// Nur für die Tests unter Mono: der Wartecursor unter seinen WPF-Namen, den die Tests von omron.update, omron.verwaltung
// und omron.generator laden; er wird nur gemerkt.
namespace System.Windows.Input
{
    public class Cursor { }

    public static class Cursors
    {
        public static Cursor Wait { get { return new Cursor(); } }
    }

    public static class Mouse
    {
        public static Cursor OverrideCursor { get; set; }
    }
}
