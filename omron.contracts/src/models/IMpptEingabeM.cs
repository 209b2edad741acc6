/*
 * Holds four int inputs: Strang, ModuleAnzahl, Modulfeld and the MpptNummer.
 */
namespace omron.contracts.models
{
    public interface IMpptEingabeM
    {
        int Strang       { get; set; }
        int ModuleAnzahl { get; set; }

        int Modulfeld  { get; set; }

        int MpptNummer { get; set; }
    }
}
