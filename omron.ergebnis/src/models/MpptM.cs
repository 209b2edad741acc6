/*
 * Holds a label, a tracker's voltages and current at set temperatures, and the inverter limits,
 * all as independent settable doubles; nothing is computed or checked, so comparing a value with
 * its limit is left to whoever fills the object.
 */
using omron.contracts.models;

namespace omron.ergebnis.models
{
    /// <summary>
    /// Spannungen und Ströme eines MPP-Trackers und die Grenzen des Wechselrichters.
    /// </summary>
    public class MpptM : IMpptM
    {
        public string Bezeichnung { get; set; }
        public double MppSpannungBei70Grad { get; set; }
        public double MppSpannungBei25Grad { get; set; }
        public double LeerlaufSpannungBeiMinus10Grad { get; set; }
        public double DcStromMax { get; set; }
        public double UmppMin { get; set; }
        public double UmppMax { get; set; }
        public double UmppMiddleValue { get; set; }
        public double UocMinTemperatur { get; set; }
        public double IdcMax { get; set; }
        public double UdcMax { get; set; }
    }
}
