/*
 * Holds the update's proxy settings: whether a proxy is used, its host, port, user and password,
 * as plain settable properties.
 */
using System;
using omron.contracts.models;

namespace omron.update.models {
    /// <summary>
    /// Proxyeinstellungen des Updates.
    /// </summary>
    public class ProxyM : IProxyM {
        public Boolean UseProxy { get; set; }
        public String ProxyHost { get; set; }
        public int ProxyPort { get; set; }
        public String ProxyUser { get; set; }
        public String ProxyPass { get; set; }
    }
}
