/*
 * Holds the same five proxy fields as IKonfiguration, without the culture or the filter id.
 */
using System;

namespace omron.contracts.models
{
    public interface IProxyM
    {
        Boolean UseProxy  { get; set; }
        String  ProxyHost { get; set; }
        int     ProxyPort { get; set; }
        String  ProxyUser { get; set; }
        String  ProxyPass { get; set; }
    }
}
