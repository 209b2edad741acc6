/*
 * Declares the view model for one generator's inputs: Hersteller, module and image lists as
 * ICollectionView, editable string fields, a Selected flag, and focus commands.
 */
using System.ComponentModel;
using Microsoft.Practices.Prism.Commands;

namespace omron.contracts.viewmodels
{
  public interface IGeneratorVm : INotifyPropertyChanged
  {
    ICollectionView HerstellerListe { get; }
    ICollectionView ModulListe { get; }
    ICollectionView ModulbilderListe { get; }

    string GeneratorNummer { get; set; }

    string ModulHersteller { get; set; }

    string ModulTyp { get; set; }

    string ModulAnzahl { get; set; }

    string Neigung { get; set; }

    string Ausrichtung { get; set; }

    string Nennleistung { get; set; }

    string Image { get; }

    DelegateCommand<string> GotFocusCommand { get; }

    DelegateCommand LostFocusCommand { get; }

    bool Selected { get; set; }

    /// <summary>
    /// MaxNennleistung is a read-only double while Nennleistung is an editable string, so comparing
    /// the two means parsing the string first.
    /// </summary>
    double MaxNennleistung { get; }
  }
}
