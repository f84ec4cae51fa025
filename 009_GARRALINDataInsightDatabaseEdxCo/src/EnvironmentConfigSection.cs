/*
 * Section form of the per-environment settings, mirroring EnvironmentConfig field for field as
 * plain strings.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class EnvironmentConfigSection
    {
        public string MagellanProxyServiceUrl { get; set; }
        public string MagellanApiServiceUrl { get; set; }
        public string ApplicationName { get; set; }
        public string BillingCode { get; set; }
    }
}
