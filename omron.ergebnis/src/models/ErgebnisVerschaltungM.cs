using System.Collections.ObjectModel;
using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Prüfwerte je MPP-Tracker der gewählten Verschaltung und der Temperaturbereich.
    /// </summary>
    public class ErgebnisVerschaltungM : IErgebnisVerschaltungM
    {
        public ErgebnisVerschaltungM()
        {
            MpptListe = new ObservableCollection<IMpptM>();
        }

        public ObservableCollection<IMpptM> MpptListe { get; set; }
        public double TemperaturMin { get; set; }
        public double TemperaturMax { get; set; }
    }
}
