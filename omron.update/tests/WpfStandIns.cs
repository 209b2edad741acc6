// Nur für die Tests unter Mono, das weder PresentationCore noch PresentationFramework hat: die Typen, die UpdateService,
// die ViewModels und der Dialogdienst (omron.verwaltung) laden, stehen hier unter ihren WPF-Namen; UpdateTests leitet die Suche nach
// beiden Assemblies auf diese Assembly um (wie die Tests von omron.generator; stubs/PresentationCore.Mono hat kein ImageSource, das
// IModalDialogService nennt). Es läuft keine Anwendung (Current bleibt null); MessageBox merkt sich die Titel und gibt
// die vorgegebene Antwort (ohne Vorgabe None, wie ein geschlossenes Fenster); der Wartecursor steht in WpfCursor.cs.
using System.Collections.Generic;

namespace System.Windows
{
    public class Window
    {
        public void Close() { }
    }

    public class Application
    {
        public static Application Current { get; private set; }
        public void Shutdown() { }
    }

    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }

    public enum MessageBoxImage { None = 0, Question = 32, Asterisk = 64 }

    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        public static readonly List<string> Titel = new List<string>();
        public static MessageBoxResult Antwort = MessageBoxResult.None;
        public static MessageBoxResult Show(string p_Text, string p_Titel, MessageBoxButton p_Knoepfe, MessageBoxImage p_Bild)
        {
            lock (Titel) Titel.Add(p_Titel);
            return Antwort;
        }
    }
}

namespace System.Windows.Controls
{
    public class UserControl { }
}

namespace System.Windows.Media
{
    public class ImageSource { }
}
