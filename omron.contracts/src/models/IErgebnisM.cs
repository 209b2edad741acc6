/*
 * Holds double maxima and ratios plus three int module counts, one each for generators Eins, Zwei
 * and Drei, so a fourth generator has no slot here.
 */
namespace omron.contracts.models
{
    public interface IErgebnisM
    {
        double SystemspannungMax { get; set; }
        double PvStromMax { get; set; }
        double LeistungsverhaeltnisVerschaltung { get; set; }
        double MppSpannungMax { get; set; }
        double LeistungsverhaeltnisTeilgenerator { get; set; }
        int AnzahlModuleGeneratorEins { get; set; }
        int AnzahlModuleGeneratorZwei { get; set; }
        int AnzahlModuleGeneratorDrei { get; set; }
    }
}
