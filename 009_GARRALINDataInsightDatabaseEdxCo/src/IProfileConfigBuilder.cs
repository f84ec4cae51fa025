/*
 * Creates column-layout profile settings and converts them to and from section form, adding
 * problems to the supplied issue list.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IProfileConfigBuilder
    {
        ProfileConfig Create();
        ProfileConfigSection ToSection(ProfileConfig config, IList<IConfigIssue> configIssues);
        ProfileConfig FromSection(ProfileConfigSection configSection);
    }
}
