/*
 * Immutable pair of a rank and a message describing one configuration problem found while reading
 * or writing settings.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class ConfigIssue : IConfigIssue
	{
		private readonly ConfigIssueRank _rank;
		private readonly string _message;

		public ConfigIssue(ConfigIssueRank rank, string message)
		{
			_rank = rank;
			_message = message;
		}

		public ConfigIssueRank Rank
		{
			get { return _rank; }
		}

		public string Message
		{
			get { return _message; }
		}
	}
}
