using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Model der Ergebnisoberfläche; die Ergebnisse selbst hält der ErgebnisOberflaecheService.
    /// </summary>
    public class ErgebnisOberflaecheM : IErgebnisOberflaecheM
    {
    }
}
