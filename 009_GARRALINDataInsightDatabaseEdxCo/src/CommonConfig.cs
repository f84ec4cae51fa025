/*
 * Plain holder for shared settings: every value, including flags, timeouts and counts, is kept as
 * an unparsed string, with proxy details nested in a ProxyConfig.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class CommonConfig
    {
        public string Environment { get; set; }
        public string UseProxy { get; set; }
        public string DetectProxySettings { get; set; }
        public ProxyConfig ProxySettings { get; set; }
        public string Timeout { get; set; }
        public string ConnectionTimeout { get; set; }
        public string SeriesPerEViewsRead { get; set; }
    }
}
