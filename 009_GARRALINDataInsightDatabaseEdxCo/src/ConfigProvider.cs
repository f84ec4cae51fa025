/*
 * Loads the profile, common and environment settings in one pass, gathers every issue from all
 * reads and hands them to a reporter once. The environment read needs the common settings first,
 * because their environment value chooses which environment file to read.
 */
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class ConfigProvider : IConfigProvider
	{
		private readonly IConfigFileAccess _configFileAccess;
		private readonly IConfigIssuesReporter _issuesReporter;

		public CommonConfigSection CommonConfig { get; private set; }
		public EnvironmentConfigSection EnvironmentConfig { get; private set; }
		public ProfileConfigSection ProfileConfig { get; private set; }

		public ConfigProvider(IConfigFileAccess configFileAccess, IConfigIssuesReporter issuesReporter)
		{
			_configFileAccess = configFileAccess;
			_issuesReporter = issuesReporter;
		}

		public void Load()
		{
			// Each Load starts a new list, so issues from earlier loads are not reported again.
			IList<IConfigIssue> issues = new List<IConfigIssue>();
			ProfileConfig = _configFileAccess.ReadProfile(issues);
			CommonConfig = _configFileAccess.Read(issues);
			// Skips the environment read when no common section came back, leaving
			// EnvironmentConfig unchanged.
			if (CommonConfig != null)
			{
				EnvironmentConfig = _configFileAccess.Read(CommonConfig.Environment, issues);
			}			
			_issuesReporter.Report(issues);
		}

		/// <summary>
		/// Only the profile is saved; common and environment sections are not written by this
		/// class.
		/// </summary>
		public void SaveProfile()
		{
			IList<IConfigIssue> issues = new List<IConfigIssue>();
			_configFileAccess.WriteProfile(ProfileConfig, issues);
			_issuesReporter.Report(issues);
		}
	}
}
