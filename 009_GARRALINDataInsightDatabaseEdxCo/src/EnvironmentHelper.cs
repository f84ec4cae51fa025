/*
 * Maps between ServerEnvironment values and the text codes that select an environment's
 * configuration, with PROD as the default. PROD has no code: GetConfigCode returns null for it,
 * and GetEnvironment turns a blank code back into PROD, so each environment round-trips through
 * its code.
 */
using System;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class EnvironmentHelper : IEnvironmentHelper
    {
        public string GetConfigCode(ServerEnvironment environment)
        {
            switch (environment)
            {
                case ServerEnvironment.DEV:
                case ServerEnvironment.QA:
                    return environment.ToString();

                case ServerEnvironment.PROD:
                    return null;

                default:
                    throw new ArgumentOutOfRangeException("environment");
            }
        }

        /// <summary>
        /// Matching ignores case and surrounding spaces, so " qa " gives QA; an unknown code such
        /// as "UAT" yields null rather than an exception.
        /// </summary>
        public ServerEnvironment? GetEnvironment(string configCode)
        {
            if (configCode.IsBlank()) return DefaultEnvironment;

            switch (configCode.Trim().ToUpper())
            {
                case "DEV":
                    return ServerEnvironment.DEV;
                case "QA":
                    return ServerEnvironment.QA;
                case "PROD":
                    return ServerEnvironment.PROD;
                default:
                    return null;
            }
        }

        public ServerEnvironment DefaultEnvironment
        {
            get { return ServerEnvironment.PROD; }
        }
    }
}
