/*
 * Holds settings for UI culture, proxy use with host, port, user and password, and an int filter
 * id. Nothing here ties the proxy fields to the UseProxy flag.
 */
using System;

namespace omron.contracts.data
{
    public interface IKonfiguration
    {
        String                UICulture        { get; set; }
        Boolean               UseProxy         { get; set; }
        String                ProxyHost        { get; set; }
        int                   ProxyPort        { get; set; }
        String                ProxyUser        { get; set; }
        String                ProxyPass        { get; set; }
        int                   WrFilterId       { get; set; }
    }
}
