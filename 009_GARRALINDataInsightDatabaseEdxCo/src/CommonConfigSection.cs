/*
 * Typed form of the common settings, filled by ToSection from parsed strings and turned back into
 * strings by FromSection.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class CommonConfigSection
	{
		public ServerEnvironment Environment { get; set; }
		public bool UseProxy { get; set; }
		public bool DetectProxySettings { get; set; }
		public ProxyConfigSection ProxySettings { get; set; }
		public int Timeout { get; set; }
		public int ConnectionTimeout { get; set; }
		public int SeriesPerEViewsRead { get; set; }
	}
}
