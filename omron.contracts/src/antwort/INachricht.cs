/*
 * Describes one message with a Prism logging category, short and long text, and an int number.
 */
using Microsoft.Practices.Prism.Logging;

namespace omron.contracts.antwort
{
    public interface INachricht
    {
        Category Typ { get; set; }
        string TextKurz { get; set; }
        string TextLang { get; set; }
        int Nummer { get; set; }
    }
}
