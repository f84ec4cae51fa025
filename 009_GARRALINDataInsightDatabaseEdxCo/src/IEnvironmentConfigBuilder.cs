/*
 * Creates per-environment settings for a ServerEnvironment and converts them to and from section
 * form, adding problems to the supplied issue list.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IEnvironmentConfigBuilder
    {
        EnvironmentConfig Create(ServerEnvironment environment);
        EnvironmentConfigSection ToSection(EnvironmentConfig config, IList<IConfigIssue> configIssues);
        EnvironmentConfig FromSection(EnvironmentConfigSection configSection);
    }
}
