using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Model der Nachverschaltung; die Verschaltungen halten die VerschaltungM der einzelnen Zeilen.
    /// </summary>
    public class NachverschaltungM : INachverschaltungM
    {
    }
}
