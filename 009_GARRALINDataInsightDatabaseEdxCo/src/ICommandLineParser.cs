/*
 * Turns a given process's command line into parameters and exposes a current parameter set.
 */
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface ICommandLineParser
    {
        ICommandLineParameters CurrentParameters { get; }
        ICommandLineParameters ReadParameters(Process process); 
    }
}
