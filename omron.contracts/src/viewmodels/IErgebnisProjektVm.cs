/*
 * Declares the project result view model. Every figure is a string ready for display, except
 * ErtragNurDeutschlandVisibility, which is a WPF Visibility that a view element can bind to
 * directly. AnzahlModuleProModulfeld and that Visibility are read-only; all other totals can be
 * set.
 */
using System.ComponentModel;
using System.Windows;

namespace omron.contracts.viewmodels
{
  public interface IErgebnisProjektVm : INotifyPropertyChanged
  {
    string PvLeistungGesamt { get; set; }

    string ScheinleistungGesamt { get; set; }

    string AcLeistungGesamt { get; set; }

    string LeistungsverhaeltnisGesamt { get; set; }

    string ErtragGesamt { get; set; }

    string ErtragSpezGesamt { get; set; }

    string UmsatzGesamt { get; set; }

    string PerformanceRatioGesamt { get; set; }

    string CoZweiEmissionVermieden { get; set; }

    string AnzahlModuleProModulfeld { get; }

    Visibility ErtragNurDeutschlandVisibility { get; }
  }
}
