/*
 * Typed proxy settings; the port stays text, and only the two flags are parsed into booleans.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class ProxyConfigSection
	{
		public string Server { get; set; }
		public string Port { get; set; }
		public string Username { get; set; }
		public string Password { get; set; }
		public bool EnableProxyRedirect { get; set; }
		public bool DisableKeepAlive { get; set; }
	}
}
