/*
 * Creates shared settings and converts them to and from their section form, adding any problems to
 * the supplied issue list.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface ICommonConfigBuilder
    {
        CommonConfig Create();
        CommonConfigSection ToSection(CommonConfig config, IList<IConfigIssue> configIssues);
        CommonConfig FromSection(CommonConfigSection configSection);
    }
}
