// Nur für die Tests unter Mono, Ergänzung zu omron.update/tests/WpfStandIns.cs (hier eingebunden): der Speichern-
// Dialog aus PresentationFramework (mit seinen Basisklassen, die die Aufrufe nennen), den VerwaltungsService für
// "Speichern unter" zeigt. Angezeigt wird nichts: der Dialog merkt sich den vorgeschlagenen Namen und antwortet mit
// der vorgegebenen Datei (null = abgebrochen).
namespace Microsoft.Win32
{
    public abstract class CommonDialog
    {
        public bool? ShowDialog() { return Zeige(); }
        protected abstract bool? Zeige();
    }

    public abstract class FileDialog : CommonDialog
    {
        public string FileName { get; set; }
        public string Filter { get; set; }
    }

    public class SaveFileDialog : FileDialog
    {
        public static string Auswahl;
        public static string Vorschlag;

        protected override bool? Zeige()
        {
            Vorschlag = FileName;
            if (Auswahl == null) return false;
            FileName = Auswahl;
            return true;
        }
    }
}
