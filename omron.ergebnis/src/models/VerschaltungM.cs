/*
 * Wraps one connection for editing: the old and new Verschaltung, how often it occurs, its yield
 * figures and one input per MPP tracker.
 */
using System.Collections.ObjectModel;
using Galnelio.Auslegung;
using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Eine Verschaltung der Kombination mit Anzahl, Ergebnissen und den Eingaben je MPP-Tracker.
    /// </summary>
    public class VerschaltungM : IVerschaltungM
    {
        public VerschaltungM()
        {
            // The list starts empty rather than null, so inputs can be added right after the
            // container resolves the model, as the rewiring test does.
            MpptListe = new ObservableCollection<IMpptEingabeM>();
        }

        public double PerformanceRation { get; set; }
        public double Leistungsverhaeltnis { get; set; }
        public double Jahresertrag { get; set; }
        public bool IsExpanded { get; set; }
        public int Anzahl { get; set; }
        public ObservableCollection<IMpptEingabeM> MpptListe { get; set; }
        public Verschaltung Verschaltung { get; set; }
        public Verschaltung VerschaltungAlt { get; set; }
        public int VerschaltungsNummer { get; set; }
    }
}
