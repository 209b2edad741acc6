/*
 * Declares a display view model for one MPPT: every value, such as MppSpannungBei70Grad or UdcMax,
 * is a read-only string, and SetModel with an IMpptM is the only member that takes input.
 */
using System.ComponentModel;
using omron.contracts.models;

namespace omron.contracts.viewmodels
{
  public interface IMpptVm : INotifyPropertyChanged
  {
    string Bezeichnung { get; }
    string MppSpannungBei70Grad { get; }
    string MppSpannungBei25Grad { get; }
    string LeerlaufSpannungBeiMinus10Grad { get; }
    string DcStromMax { get; }
    string UmppMin { get; }
    string UmppMax { get; }
    string UmppMiddleValue { get; }
    string IdcMax { get; }
    string UdcMax { get; }
    string UocMinTemperatur { get; }

    void SetModel(IMpptM p_MpptM);
  }
}
