/*
 * Declares the generator input screen view model. Typed inputs such as Projektname, Ort,
 * temperatures, CosPhi and the Leistungsverhaeltnis bounds are strings. The Land, Ort and CosPhi
 * choices are ICollectionView, and focus and generator changes arrive as commands.
 */
using System.ComponentModel;
using System.Windows.Input;
using Microsoft.Practices.Prism.Commands;

namespace omron.contracts.viewmodels
{
  public interface IGeneratorOberflaecheVm : INotifyPropertyChanged
  {
    string Projektname { get; set; }

    string Ort { get; set; }

    /// <summary>
    /// Phasenschieflast, Einstrahlung, Breitengrad and Laengengrad have only getters.
    /// </summary>
    string Phasenschieflast { get; }

    bool PhasenschieflastBeachten { get; set; }

    string Einstrahlung { get; }

    string Breitengrad { get; }

    string Laengengrad { get; }

    string ModultemperaturMin { get; set; }

    string ModultemperaturMax { get; set; }

    string PhasenschieflastGlobal { get; set; }

    string BlindleistungsFaktor { get; set; }

    string CosPhi { get; set; }
    string LeistungsverhaeltnisMin { get; set; }
    string LeistungsverhaeltnisMax { get; set; }
    bool DenmarkKp100LOnly { get; set; }

    bool DenmarkKp100LOnlyVisible { get; }

    ICollectionView LandListe { get; }

    ICollectionView OrtListe { get; }

    ICollectionView CosPhiListe { get; }

    /// <summary>
    /// GotFocusCommand carries a string parameter; LostFocusCommand has none.
    /// </summary>
    DelegateCommand<string> GotFocusCommand { get; }

    DelegateCommand LostFocusCommand { get; }

    ICommand GeneratorChangedCommand { get; }

    /// <summary>
    /// The EinstrahlungsAnpassung bounds are doubles, but the value itself is a string, so it has
    /// to be parsed before it can be compared with them.
    /// </summary>
    double EinstrahlungsAnpassungMin { get; }
    double EinstrahlungsAnpassungMax { get; }
    string EinstrahlungsAnpassung { get; set; }
  }
}
