/*
 * Declares the input view model for one MPPT entry. Strang, ModuleAnzahl and Modulfeld are
 * strings, MpptNummer is a settable int next to a read-only MpptNummerMax, and the IMpptEingabeM
 * model can be set and read back. Nachverschalten holds a settable NachverschaltenDelegate.
 */
using System.ComponentModel;
using omron.contracts.models;

namespace omron.contracts.viewmodels
{
  public interface IMpptEingabeVm : INotifyPropertyChanged
  {
    string Strang { get; set; }
    string ModuleAnzahl { get; set; }
    string Modulfeld { get; set; }
    int MpptNummer { get; set; }
    int MpptNummerMax { get; }

    void SetModel(IMpptEingabeM p_MpptEingabeM);
    IMpptEingabeM GetModel();

    NachverschaltenDelegate Nachverschalten { get; set; }
  }
}
