/*
 * Converts the common settings between their stored string form and a typed section. Create gives
 * string defaults, ToSection parses each value and falls back to a default when it is blank or
 * invalid, recording an issue for each fallback, and FromSection turns a section back into
 * strings. Booleans are written with invariant formatting as "True" or "False", which the
 * case-insensitive boolean parser reads back, so a section survives a round trip. Proxy settings
 * go through the same steps in their own helpers.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class CommonConfigBuilder : ICommonConfigBuilder
	{
		/// <summary>
		/// Fallback values used both by Create and whenever ToSection rejects or misses a setting.
		/// </summary>
		private const int DefaultTimeout = 120;
		private const int DefaultConnectionTimeout = 30;
		private const int DefaultSeriesPerEViewsRead = 50;
		private const bool DefaultUseProxy = false;
		private const bool DefaultDetectProxySettings = false;
		private const bool DefaultEnableProxyRedirect = false;
		private const bool DefaultDisableKeepAlive = false;

		private readonly IEnvironmentHelper _environmentHelper;
		/// <summary>
		/// Invariant culture keeps number and boolean text the same on every machine, so a written
		/// file parses the same way elsewhere.
		/// </summary>
		private readonly CultureInfo _cultureInfo;
		private readonly Regex _regexTrue;
		private readonly Regex _regexFalse;

		public CommonConfigBuilder(IEnvironmentHelper environmentHelper)
		{
			_cultureInfo = CultureInfo.InvariantCulture;
			// Accepts true or yes, and false or no, in any case and with surrounding whitespace: "
			// YES " gives true.
			_regexTrue = new Regex(@"^\s*(true|yes)\s*$", RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.CultureInvariant);
			_regexFalse = new Regex(@"^\s*(false|no)\s*$", RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.CultureInvariant);
			_environmentHelper = environmentHelper;
		}

		public CommonConfig Create()
		{
			// The environment is left null here; its code is resolved later by the environment
			// helper in ToSection.
			return new CommonConfig
			{
				Environment = null, //use a code for an arbitrary environment
				UseProxy = DefaultUseProxy.ToString(_cultureInfo),
				DetectProxySettings = DefaultDetectProxySettings.ToString(_cultureInfo),
				ProxySettings = CreateProxyConfig(),
				Timeout = DefaultTimeout.ToString(_cultureInfo),
				ConnectionTimeout = DefaultConnectionTimeout.ToString(_cultureInfo),
				SeriesPerEViewsRead = DefaultSeriesPerEViewsRead.ToString(_cultureInfo)
			};
		}

		/// <summary>
		/// Each setting follows one pattern: a blank value takes the default and adds an Info
		/// issue, an unparseable value takes the default and adds a Warning, and anything else is
		/// used as parsed. Issues are appended to the caller's list, which must not be null.
		/// </summary>
		public CommonConfigSection ToSection(CommonConfig config, IList<IConfigIssue> configIssues)
		{
			var section = new CommonConfigSection();

			//example: cnd 

			ServerEnvironment? environment = _environmentHelper.GetEnvironment(config.Environment);
			// An unresolved code, including a null one, is not fatal: the helper's default
			// environment is used with a warning.
			if (environment.HasValue)
			{
				section.Environment = environment.Value;
			}
			else
			{
				configIssues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("Enviroment could not be resolved from code: {0} so default value will be used", config.Environment)));
				section.Environment = _environmentHelper.DefaultEnvironment;
			}

			//examples: true, false, yes, no

			bool? useProxy;
			if (config.UseProxy.IsNotBlank())
			{
				useProxy = GetBoolean(config.UseProxy);
				if (useProxy.HasValue)
				{
					section.UseProxy = useProxy.Value;
				}
				else
				{
					section.UseProxy = DefaultUseProxy;
					configIssues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("UseProxy parameter is invalid so default value will be used: {0}", DefaultUseProxy.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.UseProxy = DefaultUseProxy;
				configIssues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("UseProxy parameter is not provided so default value will be used: {0}", DefaultUseProxy.ToString(_cultureInfo))));
			}

			//examples: true, false, yes, no

			bool? detectProxySettings;
			if (config.DetectProxySettings.IsNotBlank())
			{
				detectProxySettings = GetBoolean(config.DetectProxySettings);
				if (detectProxySettings.HasValue)
				{
					section.DetectProxySettings = detectProxySettings.Value;
				}
				else
				{
					section.DetectProxySettings = DefaultDetectProxySettings;
					configIssues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("DetectProxySettings parameter is invalid so default value will be used: {0}", DefaultDetectProxySettings.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.DetectProxySettings = DefaultDetectProxySettings;
				configIssues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("DetectProxySettings parameter is not provided so default value will be used: {0}", DefaultDetectProxySettings.ToString(_cultureInfo))));
			}

			//examples: 1, 10, 120

			int? timeout;
			if (config.Timeout.IsNotBlank())
			{
				// Zero and negative numbers are rejected, so "0" gives a warning and the timeout
				// becomes 120.
				timeout = GetPositiveInteger(config.Timeout);
				if (timeout.HasValue)
				{
					section.Timeout = timeout.Value;
				}
				else
				{
					section.Timeout = DefaultTimeout;
					configIssues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("Timeout parameter is invalid so default value will be used: {0}", DefaultTimeout.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.Timeout = DefaultTimeout;
				configIssues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("Timeout parameter is not provided so default value will be used: {0}", DefaultTimeout.ToString(_cultureInfo))));
			}

			//examples: 1, 10, 120

			int? connectionTimeout;
			if (config.ConnectionTimeout.IsNotBlank())
			{
				connectionTimeout = GetPositiveInteger(config.ConnectionTimeout);
				if (connectionTimeout.HasValue)
				{
					section.ConnectionTimeout = connectionTimeout.Value;
				}
				else
				{
					section.ConnectionTimeout = DefaultConnectionTimeout;
					configIssues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("ConnectionTimeout parameter is invalid so default value will be used: {0}", DefaultConnectionTimeout.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.ConnectionTimeout = DefaultConnectionTimeout;
				configIssues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("ConnectionTimeout parameter is not provided so default value will be used: {0}", DefaultConnectionTimeout.ToString(_cultureInfo))));
			}

			//examples: 1, 10, 120

			int? seriesPerEViewsRead;
			if (config.SeriesPerEViewsRead.IsNotBlank())
			{
				seriesPerEViewsRead = GetPositiveInteger(config.SeriesPerEViewsRead);
				if (seriesPerEViewsRead.HasValue)
				{
					section.SeriesPerEViewsRead = seriesPerEViewsRead.Value;
				}
				else
				{
					section.SeriesPerEViewsRead = DefaultSeriesPerEViewsRead;
					configIssues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("SeriesPerEViewsRead parameter is invalid so default value will be used: {0}", DefaultSeriesPerEViewsRead.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.SeriesPerEViewsRead = DefaultSeriesPerEViewsRead;
				configIssues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("SeriesPerEViewsRead parameter is not provided so default value will be used: {0}", DefaultSeriesPerEViewsRead.ToString(_cultureInfo))));
			}

			// Proxy settings are parsed last and add their issues to the same list.
			section.ProxySettings = ToProxySection(config.ProxySettings, configIssues);
			return section;
		}

		private ProxyConfigSection ToProxySection(ProxyConfig proxyConfig, IList<IConfigIssue> issues)
		{
			// A missing proxy block is replaced by defaults whose boolean strings are non-blank
			// and valid, so it produces no issues of its own.
			if (proxyConfig == null)
			{
				proxyConfig = CreateProxyConfig();
			}
			// Server, port and credentials are copied as plain text without any checks.
			var section = new ProxyConfigSection
			              	{
			              		Server = proxyConfig.Server,
			              		Port = proxyConfig.Port,
			              		Username = proxyConfig.Username,
			              		Password = proxyConfig.Password
			              	};

			//examples: true, false, yes, no

			bool? enableProxyRedirect;
			if (proxyConfig.EnableProxyRedirect.IsNotBlank())
			{
				enableProxyRedirect = GetBoolean(proxyConfig.EnableProxyRedirect);
				if (enableProxyRedirect.HasValue)
				{
					section.EnableProxyRedirect = enableProxyRedirect.Value;
				}
				else
				{
					section.EnableProxyRedirect = DefaultEnableProxyRedirect;
					issues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("EnableProxyRedirect parameter is invalid so default value will be used: {0}", DefaultEnableProxyRedirect.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.EnableProxyRedirect = DefaultEnableProxyRedirect;
				issues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("EnableProxyRedirect parameter is not provided so default value will be used: {0}", DefaultEnableProxyRedirect.ToString(_cultureInfo))));
			}

			//examples: true, false, yes, no

			bool? disableKeepAlive;
			if (proxyConfig.DisableKeepAlive.IsNotBlank())
			{
				disableKeepAlive = GetBoolean(proxyConfig.DisableKeepAlive);
				if (disableKeepAlive.HasValue)
				{
					section.DisableKeepAlive = disableKeepAlive.Value;
				}
				else
				{
					section.DisableKeepAlive = DefaultDisableKeepAlive;
					issues.Add(CreateIssue(ConfigIssueRank.Warning, string.Format("DisableKeepAlive parameter is invalid so default value will be used: {0}", DefaultDisableKeepAlive.ToString(_cultureInfo))));
				}
			}
			else
			{
				section.DisableKeepAlive = DefaultDisableKeepAlive;
				issues.Add(CreateIssue(ConfigIssueRank.Info, string.Format("DisableKeepAlive parameter is not provided so default value will be used: {0}", DefaultDisableKeepAlive.ToString(_cultureInfo))));
			}

			return section;
		}

		public CommonConfig FromSection(CommonConfigSection configSection)
		{
			// The environment enum is turned back into its code by the helper, the reverse of the
			// lookup in ToSection.
			return new CommonConfig
			{
				Environment = _environmentHelper.GetConfigCode(configSection.Environment),
				UseProxy = configSection.UseProxy.ToString(_cultureInfo),
				DetectProxySettings = configSection.DetectProxySettings.ToString(_cultureInfo),
				ProxySettings = FromProxySection(configSection.ProxySettings),
				Timeout = configSection.Timeout.ToString(_cultureInfo),
				ConnectionTimeout = configSection.ConnectionTimeout.ToString(_cultureInfo),
				SeriesPerEViewsRead = configSection.SeriesPerEViewsRead.ToString(_cultureInfo)
			};
		}
		
		private ProxyConfig FromProxySection(ProxyConfigSection proxySection)
		{
			// A section with no proxy part is written out with the same defaults Create uses.
			if (proxySection == null)
			{
				return CreateProxyConfig();
			}
			return new ProxyConfig
			{
				Server = proxySection.Server,
				Port = proxySection.Port,
				Username = proxySection.Username,
				Password = proxySection.Password,
				EnableProxyRedirect = proxySection.EnableProxyRedirect.ToString(_cultureInfo),
				DisableKeepAlive = proxySection.DisableKeepAlive.ToString(_cultureInfo)
			};
		}
		
		/// <summary>
		/// Empty strings rather than nulls for the text fields, with the boolean defaults as text.
		/// </summary>
		private ProxyConfig CreateProxyConfig()
		{
			return new ProxyConfig
			{
				Server = string.Empty,
				Port = string.Empty,
				Username = string.Empty,
				Password = string.Empty,
				EnableProxyRedirect = DefaultEnableProxyRedirect.ToString(_cultureInfo),
				DisableKeepAlive = DefaultDisableKeepAlive.ToString(_cultureInfo)
			};
		}

		/// <summary>
		/// Returns null for anything that is neither a true nor a false word, for example "1" or
		/// "on", so the caller can fall back to a default.
		/// </summary>
		private bool? GetBoolean(string text)
		{
			if (_regexTrue.IsMatch(text))
			{
				return true;
			}
			if (_regexFalse.IsMatch(text))
			{
				return false;
			}
			return null;
		}

		private int? GetPositiveInteger(string text)
		{
			int result;
			// NumberStyles.Integer allows surrounding whitespace and a leading sign, so " +5 "
			// gives 5, while "-3", "abc" or a value beyond the int range gives null.
			if (int.TryParse(text, NumberStyles.Integer, _cultureInfo, out result) && result > 0)
			{
				return result;
			}
			return null;
		}

		/// <summary>
		/// Every issue this builder raises is created here, so an override changes the issue type
		/// for all of them.
		/// </summary>
		protected virtual IConfigIssue CreateIssue(ConfigIssueRank rank, string message)
		{
			return new ConfigIssue(rank, message);
		}
	}
}
