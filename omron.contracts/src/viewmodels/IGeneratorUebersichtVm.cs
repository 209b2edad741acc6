/*
 * Declares a read-only summary of one generator. initModel fills it from a tuple of int, int,
 * string, double and double, and setAnzahl changes the count afterwards.
 */
using System;
using System.ComponentModel;

namespace omron.contracts.viewmodels
{
  public interface IGeneratorUebersichtVm : INotifyPropertyChanged
  {
    string AnzahlModule { get; }
    string ModulName { get; }
    string Neigung { get; }
    string Ausrichtung { get; }

    void initModel(Tuple<int, int, string, double, double> p_Daten);

    void setAnzahl(int p_Anzahl);
  }
}
