using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Eingabe eines MPP-Trackers: Stränge, Module pro Strang und Modulfeld (Dach).
    /// </summary>
    public class MpptEingabeM : IMpptEingabeM
    {
        public int Strang { get; set; }
        public int ModuleAnzahl { get; set; }
        public int Modulfeld { get; set; }
        public int MpptNummer { get; set; }
    }
}
