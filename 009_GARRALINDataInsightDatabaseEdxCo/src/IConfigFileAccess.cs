/*
 * Reads and writes three kinds of stored configuration section: shared, one per ServerEnvironment,
 * and a profile. Every call takes a caller-owned issue list to which problems can be added.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IConfigFileAccess
    {
        CommonConfigSection Read(IList<IConfigIssue> configIssues);
        EnvironmentConfigSection Read(ServerEnvironment environment, IList<IConfigIssue> configIssues);
        void Write(CommonConfigSection configSection, IList<IConfigIssue> configIssues);
        void Write(EnvironmentConfigSection configSection, ServerEnvironment environment, IList<IConfigIssue> configIssues);
        ProfileConfigSection ReadProfile(IList<IConfigIssue> configIssues);
        void WriteProfile(ProfileConfigSection configSection, IList<IConfigIssue> configIssues);
    }
}
