using omron.contracts.models;

namespace omron.mitteilung.models {
    /// <summary>
    /// Datenmodell der Übersicht; ihre Anzeige kommt aus Ereignissen, das Modell trägt keine Daten.
    /// </summary>
    public class UebersichtM : IUebersichtM {
    }
}
