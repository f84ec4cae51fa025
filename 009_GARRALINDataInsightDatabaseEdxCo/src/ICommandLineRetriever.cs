/*
 * Obtains the raw command-line string of a given process.
 */
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface ICommandLineRetriever
    {
        string GetCommandLine(Process process);
    }
}
