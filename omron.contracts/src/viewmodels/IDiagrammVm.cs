/*
 * Declares a diagram view model whose curves are ObservableCollection<Point> properties, so a
 * bound chart can follow their changes: three U_I series, Limit, Rated and Recommended, and three
 * P_U series. It also has TemperaturMin and TemperaturMax as read-only strings and the commands
 * UiCommand, PuCommand and EscCommand.
 */
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;

namespace omron.contracts.viewmodels
{
  public interface IDiagrammVm : INotifyPropertyChanged
  {
    string AktuellerMppt { get; set; }

    ObservableCollection<Point> U_I_MinusZehnGradCelsius { get; set; }
    ObservableCollection<Point> U_I_FuenfundzwanzigGradCelsius { get; set; }
    ObservableCollection<Point> U_I_FuenfundsiebzigGradCelsius { get; set; }
    ObservableCollection<Point> Limit { get; set; }
    /// <summary>
    /// Rated and Recommended are collections here, although
    /// IErgebnisOberflaecheService.GetDiagrammPunkte returns each of them as a single ref Point.
    /// </summary>
    ObservableCollection<Point> Rated { get; set; }
    ObservableCollection<Point> Recommended { get; set; }

    ObservableCollection<Point> P_U_MinimumTemperatur { get; set; }
    ObservableCollection<Point> P_U_MittlereTemperatur { get; set; }
    ObservableCollection<Point> P_U_MaximumTemperatur { get; set; }

    string TemperaturMin { get; }
    string TemperaturMax { get; }

    ICommand UiCommand { get; }
    ICommand PuCommand { get; }
    ICommand EscCommand { get; }
  }
}
