/*
 * Per-server settings: two service endpoints plus application name and billing code, all held as
 * plain strings.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class EnvironmentConfig
    {
        public string MagellanProxyServiceUrl { get; set; }
        public string MagellanApiServiceUrl { get; set; }
        public string ApplicationName { get; set; }
        public string BillingCode { get; set; }
    }
}
