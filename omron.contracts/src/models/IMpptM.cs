/*
 * Holds one MPPT's Bezeichnung and double values: MPP and Leerlauf voltages at fixed temperatures,
 * Umpp bounds with a middle value, and current and voltage limits.
 */
using System;

namespace omron.contracts.models
{
    public interface IMpptM
    {
        String Bezeichnung { get; set; }
        Double MppSpannungBei70Grad { get; set; }
        Double MppSpannungBei25Grad { get; set; }
        Double LeerlaufSpannungBeiMinus10Grad { get; set; }
        Double DcStromMax { get; set; }
        Double UmppMin { get; set; }
        Double UmppMax { get; set; }
        Double UmppMiddleValue { get; set; }
        Double UocMinTemperatur { get; set; }
        Double IdcMax { get; set; }
        Double UdcMax { get; set; }
    }
}
