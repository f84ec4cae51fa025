/*
 * One reported configuration problem: a severity rank and a readable message.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public interface IConfigIssue
    {
        ConfigIssueRank Rank { get; }
        string Message { get; }

    }
}
