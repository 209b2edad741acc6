/*
 * Declares the result view model. SystemspannungMax, PvStromMax, MppSpannungMax, both
 * Leistungsverhaeltnis values and the module counts of the three generators are all settable
 * strings, so any formatting happens before the values are set.
 */
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface IErgebnisVm : INotifyPropertyChanged
  {
    string SystemspannungMax { get; set; }

    string PvStromMax { get; set; }

    string LeistungsverhaeltnisVerschaltung { get; set; }

    string MppSpannungMax { get; set; }

    string LeistungsverhaeltnisTeilgenerator { get; set; }

    string AnzahlModuleGeneratorEins { get; set; }
    string AnzahlModuleGeneratorZwei { get; set; }
    string AnzahlModuleGeneratorDrei { get; set; }
  }
}
