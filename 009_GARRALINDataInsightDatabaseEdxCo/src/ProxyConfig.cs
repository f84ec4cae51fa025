/*
 * Proxy connection details; the port and both switches are kept as unparsed strings.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class ProxyConfig
    {
        public string Server { get; set; }
        public string Port { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public string EnableProxyRedirect { get; set; }
        public string DisableKeepAlive { get; set; }
    }
}
