/*
 * Reads and writes the common, environment and profile configuration files, pairing a serializer
 * for each file with a builder that converts between file and section form. Every read follows one
 * order: get the path, deserialize, and on a failure or a missing file build defaults and try to
 * write them back, so the file exists next time; the builder then makes the section. No method
 * throws; every failure becomes a warning in the caller's issue list.
 */
using System;
using System.Collections.Generic;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class ConfigFileAccess : IConfigFileAccess
	{
		private readonly IConfigSerializer<CommonConfig> _commonConfigSerializer;
		private readonly IConfigSerializer<EnvironmentConfig> _environmentConfigSerializer;
		private readonly IConfigSerializer<ProfileConfig> _profileConfigSerializer;
		private readonly ICommonConfigBuilder _commonConfigBuilder;
		private readonly IEnvironmentConfigBuilder _environmentConfigBuilder;
		private readonly IProfileConfigBuilder _profileConfigBuilder;
		private readonly IEnvironmentHelper _environmentHelper;

		public ConfigFileAccess(
			IConfigSerializer<CommonConfig> commonConfigSerializer, 
			IConfigSerializer<EnvironmentConfig> environmentConfigSerializer, 
			IConfigSerializer<ProfileConfig> profileConfigSerializer, 
			ICommonConfigBuilder commonConfigBuilder, 
			IEnvironmentConfigBuilder environmentConfigBuilder, 
			IProfileConfigBuilder profileConfigBuilder, 
			IEnvironmentHelper environmentHelper)
		{
			_commonConfigSerializer = commonConfigSerializer;
			_environmentConfigSerializer = environmentConfigSerializer;
			_profileConfigSerializer = profileConfigSerializer;
			_commonConfigBuilder = commonConfigBuilder;
			_environmentConfigBuilder = environmentConfigBuilder;
			_profileConfigBuilder = profileConfigBuilder;
			_environmentHelper = environmentHelper;
		}

		public CommonConfigSection Read(IList<IConfigIssue> configIssues)
		{
			//reading configuration
			CommonConfig commonConfig = null;
			string filePath = null;
			try
			{
				filePath = PathRetriever.GetCommonConfigFilePath();
				// The serializer returns null for a missing file, which falls through to the
				// defaults below without a warning here.
				commonConfig = _commonConfigSerializer.Read(filePath);
			}
			catch (Exception ex)
			{
				// The exception message is kept in the issue text so the cause can be seen in the
				// report.
				var message = string.Format("Problem occurred while reading common configuration so default values will be used. {0}", ex.Message);
				configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
			}
			//defaults
			if (commonConfig == null)
			{
				commonConfig = _commonConfigBuilder.Create();
				try
				{
					// Saving the defaults creates the file for later runs; if the path could not
					// be found, filePath is still null here and the failure becomes a warning.
					_commonConfigSerializer.Write(filePath, commonConfig);
				}
				catch (Exception ex)
				{
					var message = string.Format("Problem occurred while writing common configuration. {0}", ex.Message);
					configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
				}
			}
			// Runs whether the data came from the file or from defaults, so parsing issues are
			// reported in both cases.
			return _commonConfigBuilder.ToSection(commonConfig, configIssues);
		}

		public EnvironmentConfigSection Read(ServerEnvironment environment, IList<IConfigIssue> configIssues)
		{
			//reading configuration
			EnvironmentConfig environmentConfig = null;
			string filePath = null;
			try
			{
				// The environment's file name comes from its config code, so each environment gets
				// its own file.
				filePath = PathRetriever.GetEnvironmentConfigFilePath(_environmentHelper.GetConfigCode(environment));
				environmentConfig = _environmentConfigSerializer.Read(filePath);
			}
			catch (Exception ex)
			{
				var message = string.Format("Problem occurred while reading environment configuration so default values will be used. {0}", ex.Message);
				configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
			}
			//defaults
			if (environmentConfig == null)
			{
				// Defaults depend on the requested environment, unlike the common and profile
				// defaults.
				environmentConfig = _environmentConfigBuilder.Create(environment);
				try
				{
					_environmentConfigSerializer.Write(filePath, environmentConfig);
				}
				catch (Exception ex)
				{
					var message = string.Format("Problem occurred while writing environment configuration. {0}", ex.Message);
					configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
				}
			}
			return _environmentConfigBuilder.ToSection(environmentConfig, configIssues);
		}

		public void Write(CommonConfigSection configSection, IList<IConfigIssue> configIssues)
		{
			try
			{
				string filePath = PathRetriever.GetCommonConfigFilePath();
				// A null section writes nothing and adds no issue.
				if (configSection != null)
				{
					_commonConfigSerializer.Write(filePath, _commonConfigBuilder.FromSection(configSection));
				}
			}
			catch (Exception ex)
			{
				var message = string.Format("Problem occurred while writing common configuration. {0}", ex.Message);
				configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
			}
		}

		public void Write(EnvironmentConfigSection configSection, ServerEnvironment environment, IList<IConfigIssue> configIssues)
		{
			try
			{
				// Same rules as the common write, but the target path comes from the environment's
				// config code.
				string filePath = PathRetriever.GetEnvironmentConfigFilePath(_environmentHelper.GetConfigCode(environment));
				if (configSection != null)
				{
					_environmentConfigSerializer.Write(filePath, _environmentConfigBuilder.FromSection(configSection));
				}
			}
			catch (Exception ex)
			{
				var message = string.Format("Problem occurred while writing environment configuration. {0}", ex.Message);
				configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
			}
		}

		public ProfileConfigSection ReadProfile(IList<IConfigIssue> configIssues)
		{
			//reading configuration
			ProfileConfig profileConfig = null;
			string filePath = null;
			try
			{
				// The profile file follows the same read, defaults and write-back steps as the
				// common file.
				filePath = PathRetriever.GetProfileConfigFilePath();
				profileConfig = _profileConfigSerializer.Read(filePath);
			}
			catch (Exception ex)
			{
				var message = string.Format("Problem occurred while reading profile configuration so default values will be used. {0}", ex.Message);
				configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
			}
			//defaults
			if (profileConfig == null)
			{
				profileConfig = _profileConfigBuilder.Create();
				try
				{
					_profileConfigSerializer.Write(filePath, profileConfig);
				}
				catch (Exception ex)
				{
					var message = string.Format("Problem occurred while writing profile configuration. {0}", ex.Message);
					configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
				}
			}
			return _profileConfigBuilder.ToSection(profileConfig, configIssues);
		}

		public void WriteProfile(ProfileConfigSection configSection, IList<IConfigIssue> configIssues)
		{
			try
			{
				string filePath = PathRetriever.GetProfileConfigFilePath();
				// A null section leaves the existing profile file untouched.
				if (configSection != null)
				{
					_profileConfigSerializer.Write(filePath, _profileConfigBuilder.FromSection(configSection));
				}
			}
			catch (Exception ex)
			{
				var message = string.Format("Problem occurred while writing profile configuration. {0}", ex.Message);
				configIssues.Add(new ConfigIssue(ConfigIssueRank.Warning, message));
			}
		}
	}
}
