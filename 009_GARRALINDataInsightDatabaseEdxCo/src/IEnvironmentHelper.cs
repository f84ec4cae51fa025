/*
 * Translates between ServerEnvironment values and their configuration codes, and names the default
 * environment.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IEnvironmentHelper
    {
        string GetConfigCode(ServerEnvironment environment);
        ServerEnvironment? GetEnvironment(string configCode);
        ServerEnvironment DefaultEnvironment { get; }

    }
}
