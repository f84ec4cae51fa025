/*
 * Receives the whole collected list of configuration issues for reporting.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IConfigIssuesReporter
    {
        void Report(IList<IConfigIssue> issues);
    }
}
