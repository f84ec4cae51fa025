/*
 * Severity attached to each configuration issue; Error has the underlying value zero.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public enum ConfigIssueRank
    {
        Error,
        Warning,
        Info
    }
}
