using omron.contracts.models;

namespace omron.mitteilung.models {
    /// <summary>
    /// Datenmodell der Hilfe; die Hilfetexte stehen in den Ressourcen, das Modell trägt keine Daten.
    /// </summary>
    public class HilfeM : IHilfeM {
    }
}
