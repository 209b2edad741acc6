using System;
using omron.contracts.data;

namespace omron.shell.data
{
    /// <summary>
    /// Die Einstellungen des Programms, als XML gespeichert (öffentlich für den Serialisierer).
    /// </summary>
    public class Konfiguration : IKonfiguration
    {
        public String UICulture { get; set; }
        public Boolean UseProxy { get; set; }
        public String ProxyHost { get; set; }
        public int ProxyPort { get; set; }
        public String ProxyUser { get; set; }
        public String ProxyPass { get; set; }
        public int WrFilterId { get; set; }
    }
}
