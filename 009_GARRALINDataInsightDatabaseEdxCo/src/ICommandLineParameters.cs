/*
 * Parsed command-line options: credentials, close and run-inactive flags, and a check of whether
 * another parameter set requires a restart.
 */
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface ICommandLineParameters
    {
        ICredentials Credentials { get; set; }
        bool CloseApplication { get; set; }
        bool RunApplicationAsInactive { get; set; }
        bool IsRestartRequired(ICommandLineParameters parameters);
    }
}
