/*
 * Builds per-environment settings and converts them to and from the section form. Create supplies
 * hard-coded endpoints for each ServerEnvironment. ToSection calls Create for the helper's default
 * environment and uses it to fill any blank value in a supplied config, adding one Warning per
 * fallback to the caller's issue list. FromSection copies the four fields back without checks.
 * ToSection creates its issues through the virtual CreateIssue, which a subclass may override.
 */
using System;
using System.Collections.Generic;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class EnvironmentConfigBuilder: IEnvironmentConfigBuilder 
    {
        /// <summary>
        /// Used only in ToSection, to learn which environment's defaults fill blank values.
        /// </summary>
        private readonly IEnvironmentHelper _environmentHelper;
      
        public EnvironmentConfigBuilder(IEnvironmentHelper environmentHelper)
        {
            _environmentHelper = environmentHelper;
        }

        /// <summary>
        /// ApplicationName is always "EViews" and BillingCode always null; only the two URLs vary
        /// by environment.
        /// </summary>
        public EnvironmentConfig Create(ServerEnvironment environment)
        {
            var configuration = new EnvironmentConfig
            {
                ApplicationName = "EViews",
                BillingCode = null
            };

            switch (environment)
            {
                case ServerEnvironment.DEV:
                    configuration.MagellanProxyServiceUrl = "http://dev-server.example/DI.Webservice4/Service.asmx";
                    configuration.MagellanApiServiceUrl = "http://dev-server.example/MagellanApi/Service.asmx";
                    break;

                case ServerEnvironment.QA:
                    configuration.MagellanProxyServiceUrl = "http://proxy.qa-server.example/Magellan/Service.asmx";
                    configuration.MagellanApiServiceUrl = "https://api.qa-server.example";
                    break;

                case ServerEnvironment.PROD:
                    configuration.MagellanProxyServiceUrl = "http://proxy.prod-server.example/magellan/service.asmx";
                    configuration.MagellanApiServiceUrl = "https://api.prod-server.example/service.asmx";
                    break;

                // Any value outside DEV, QA and PROD, such as an integer cast to the enum, is
                // rejected instead of being left with empty URLs.
                default:
                    throw new ArgumentOutOfRangeException("environment");
            }

            return configuration;
        }


        /// <summary>
        /// BillingCode is copied as is, even when blank, and raises no issue; only the other three
        /// fields fall back to defaults. For example, a config with only ApplicationName set yields
        /// two warnings and, with the helper returning PROD, the PROD proxy and API URLs.
        /// </summary>
        public EnvironmentConfigSection ToSection(EnvironmentConfig config, IList<IConfigIssue> configIssues)
        {
            // Defaults are built once up front, even when every field turns out to be filled.
            var defaultConfiguration = Create(_environmentHelper.DefaultEnvironment);
            var configSection = new EnvironmentConfigSection()
            {
                BillingCode = config.BillingCode
            };

            // A value that fails IsNotBlank is replaced by the default and reported; the same
            // pattern repeats for both URLs below.
            if (config.ApplicationName.IsNotBlank())
            {
                configSection.ApplicationName = config.ApplicationName;
            }
            else
            {
                configSection.ApplicationName = defaultConfiguration.ApplicationName;
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning, "ApplicationName parameter is not provided so default value will be used"));
            }

            if (config.MagellanProxyServiceUrl.IsNotBlank())
            {
                configSection.MagellanProxyServiceUrl = config.MagellanProxyServiceUrl;
            }
            else
            {
                configSection.MagellanProxyServiceUrl = defaultConfiguration.MagellanProxyServiceUrl;
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning, "MagellanProxyServiceUrl parameter is not provided so default value will be used"));
            }

            if (config.MagellanApiServiceUrl.IsNotBlank())
            {
                configSection.MagellanApiServiceUrl = config.MagellanApiServiceUrl;
            }
            else
            {
                configSection.MagellanApiServiceUrl = defaultConfiguration.MagellanApiServiceUrl;
                configIssues.Add(CreateIssue(ConfigIssueRank.Warning, "MagellanApiServiceUrl parameter is not provided so default value will be used"));
            }


            return configSection;
        }


        /// <summary>
        /// Direct copy with no defaults and no validation, so blank section values stay blank.
        /// </summary>
        public EnvironmentConfig FromSection(EnvironmentConfigSection configSection)
        {
            return new EnvironmentConfig()
            {
                ApplicationName = configSection.ApplicationName,
                BillingCode = configSection.BillingCode,
                MagellanApiServiceUrl = configSection.MagellanApiServiceUrl,
                MagellanProxyServiceUrl = configSection.MagellanProxyServiceUrl
            };
        }


        /// <summary>
        /// Virtual so a subclass can substitute its own IConfigIssue type.
        /// </summary>
        protected virtual IConfigIssue CreateIssue(ConfigIssueRank rank, string message)
        {
            return new ConfigIssue(rank, message);
        }
    }
}
