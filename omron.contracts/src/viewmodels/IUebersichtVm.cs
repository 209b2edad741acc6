/*
 * Read-only summary contract for one view: three generator summaries, each paired with a
 * Visibility, the selected Land category and location, and three text slots (Warning, Nachricht,
 * Meldung), each with its own visibility and brush.
 */
namespace omron.contracts.viewmodels
{
    using omron.contracts.data;
    using omron.contracts.models;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Media;

    public interface IUebersichtVm : INotifyPropertyChanged
    {

        IGeneratorUebersichtVm TG1 { get; }

        System.Windows.Visibility TG1Visible { get; }

        IGeneratorUebersichtVm TG2 { get; }

        System.Windows.Visibility TG2Visible { get; }

        IGeneratorUebersichtVm TG3 { get; }

        System.Windows.Visibility TG3Visible { get; }

        IKategorieVm Land { get; }

        IStandortVm Ort { get; }

        string Warning { get; }

        Visibility WarningVisible { get; }

        /// <summary>
        /// ProgressVisible has no text or brush of its own, unlike the three message slots.
        /// </summary>
        Visibility ProgressVisible { get; }

        Brush WarningForeground { get; }

        string Nachricht { get; }

        Visibility NachrichtVisible { get; }

        Brush NachrichtForeground { get; }

        string Meldung { get; }

        Visibility MeldungVisible { get; }

        Brush MeldungForeground { get; }

        Visibility StoppschildVisibility { get; }

        /// <summary>
        /// The only member that writes; it takes an int selecting the target and an int count.
        /// </summary>
        void setAnzahl(int p_TgNummer, int p_Anzahl);
    }
}
