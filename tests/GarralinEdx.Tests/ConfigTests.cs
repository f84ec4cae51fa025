/*
 * These tests cover configuration loading, the rules that turn raw config values into typed
 * sections, command-line parsing and two contract helpers. ConfigFileTests points XDG_CONFIG_HOME
 * at a fresh temp folder for each test, wires a real ConfigProvider to that folder and collects
 * the issues it reports. The rule tests call the builders directly. The command-line tests feed
 * fixed text through a retriever they implement themselves. xUnit builds a new instance for every
 * test method, so the constructor and Dispose run around each test.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using GARRALIN.DataInsight.Database.Edx.Configuration;
using GARRALIN.DataInsight.Database.Edx.Contracts;
using Xunit;

namespace GarralinEdx.Tests
{
    /// <summary>
    /// The class is its own issue reporter: Provider hands `this` to ConfigProvider, so every issue
    /// raised during Load lands in _reported for the test to inspect.
    /// </summary>
    public class ConfigFileTests : IDisposable, IConfigIssuesReporter
    {
        // The files live under the application data folder, which Mono takes from XDG_CONFIG_HOME.
        private readonly string _home = Path.Combine(Path.GetTempPath(), "garralin-tests-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The earlier value may be null; Dispose writes it back, and setting a variable to null
        /// removes it.
        /// </summary>
        private readonly string _saved = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
        private readonly List<IConfigIssue> _reported = new List<IConfigIssue>();

        public ConfigFileTests() { Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _home); }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _saved);
            // The delete is recursive because Load writes default files into the folder.
            if (Directory.Exists(_home)) Directory.Delete(_home, true);
        }

        /// <summary>
        /// Issues pile up across every provider made in one test, so later assertions see the
        /// totals from all loads.
        /// </summary>
        public void Report(IList<IConfigIssue> issues) { _reported.AddRange(issues); }

        /// <summary>
        /// Each call wires new serializers, builders and access objects, so a second provider reads
        /// the files from disk rather than reusing in-memory state.
        /// </summary>
        private ConfigProvider Provider()
        {
            var helper = new EnvironmentHelper();
            var access = new ConfigFileAccess(new ConfigSerializer<CommonConfig>(), new ConfigSerializer<EnvironmentConfig>(),
                new ConfigSerializer<ProfileConfig>(), new CommonConfigBuilder(helper), new EnvironmentConfigBuilder(helper),
                new ProfileConfigBuilder(), helper);
            return new ConfigProvider(access, this);
        }

        private static void Write(string path, string xml)
        {
            // The temp home does not exist until the first write, so its directories are created
            // here.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, xml);
        }

        [Fact]
        public void LoadReadsTheFilesReportsIssuesAndSavesTheProfile()
        {
            // The XML mixes good and bad values. "qa" selects the QA environment file written
            // next, "yes" reads as true, and the unparseable Timeout "abc" is replaced by 120 with
            // a reported issue.
            Write(PathRetriever.GetCommonConfigFilePath(), "<CommonConfig><Environment>qa</Environment><UseProxy>yes</UseProxy><Timeout>abc</Timeout>" +
                "<ConnectionTimeout>15</ConnectionTimeout><SeriesPerEViewsRead>100</SeriesPerEViewsRead><DetectProxySettings>no</DetectProxySettings>" +
                "<ProxySettings><Server>proxy.local</Server><EnableProxyRedirect>true</EnableProxyRedirect><DisableKeepAlive>false</DisableKeepAlive></ProxySettings></CommonConfig>");
            Write(PathRetriever.GetEnvironmentConfigFilePath("QA"), "<EnvironmentConfig><MagellanApiServiceUrl>https://api.local</MagellanApiServiceUrl>" +
                "<MagellanProxyServiceUrl>http://proxy.local</MagellanProxyServiceUrl><ApplicationName>Edx</ApplicationName><BillingCode>B-42</BillingCode></EnvironmentConfig>");
            // The lowercase "symbol" is accepted as a column name, while "Colour" is dropped and
            // reported.
            Write(PathRetriever.GetProfileConfigFilePath(), "<ProfileConfig><ColumnsOrder><string>symbol</string><string>Colour</string></ColumnsOrder>" +
                "<VisibleColumns><string>LastValue</string></VisibleColumns></ProfileConfig>");

            var provider = Provider();
            provider.Load();
            Assert.Equal(ServerEnvironment.QA, provider.CommonConfig.Environment);
            Assert.True(provider.CommonConfig.UseProxy);
            Assert.Equal(120, provider.CommonConfig.Timeout);
            Assert.Equal(15, provider.CommonConfig.ConnectionTimeout);
            Assert.Equal("proxy.local", provider.CommonConfig.ProxySettings.Server);
            Assert.True(provider.CommonConfig.ProxySettings.EnableProxyRedirect);
            Assert.Equal("https://api.local", provider.EnvironmentConfig.MagellanApiServiceUrl);
            Assert.Equal("B-42", provider.EnvironmentConfig.BillingCode);
            Assert.Equal(new[] { TimeSeriesAttribute.Symbol }, provider.ProfileConfig.ColumnsOrder);
            // The exact sequence of messages is asserted, so any change in the order Load reports
            // issues breaks this test.
            Assert.Equal(new[] { "Column name in order is invalid: Colour", "Timeout parameter is invalid so default value will be used: 120" },
                _reported.Select(i => i.Message));

            // Adding a column, saving, then loading with a separate provider proves that
            // SaveProfile persists the profile to disk.
            provider.ProfileConfig.VisibleColumns.Add(TimeSeriesAttribute.UnitsShort);
            provider.SaveProfile();
            var again = Provider();
            again.Load();
            Assert.Equal(new[] { TimeSeriesAttribute.LastValue, TimeSeriesAttribute.UnitsShort }, again.ProfileConfig.VisibleColumns);
        }

        [Fact]
        public void MissingFilesGiveDefaultsThatAreWrittenAndBrokenOnesAWarning()
        {
            var provider = Provider();
            // With no files present, Load reports nothing and falls back to the PROD defaults.
            provider.Load();
            Assert.Empty(_reported);
            Assert.Equal(ServerEnvironment.PROD, provider.CommonConfig.Environment);
            Assert.Equal(50, provider.CommonConfig.SeriesPerEViewsRead);
            Assert.Equal("EViews", provider.EnvironmentConfig.ApplicationName);
            Assert.Contains(TimeSeriesAttribute.Symbol, provider.ProfileConfig.VisibleColumns);
            // Load also writes all three missing files. A null code maps to the default
            // environment file.
            Assert.True(File.Exists(PathRetriever.GetCommonConfigFilePath()));
            Assert.True(File.Exists(PathRetriever.GetEnvironmentConfigFilePath(null)));
            Assert.True(File.Exists(PathRetriever.GetProfileConfigFilePath()));

            // A truncated profile is written in place of the default one. The first load reported
            // nothing, so the single issue checked below comes from this second load.
            File.WriteAllText(PathRetriever.GetProfileConfigFilePath(), "<ProfileConfig><Visible");
            Provider().Load();
            Assert.Single(_reported);
            Assert.Equal(ConfigIssueRank.Warning, _reported[0].Rank);
            // Broken XML gives a Warning, not an exception.
            Assert.StartsWith("Problem occurred while reading profile configuration", _reported[0].Message);
        }

        [Fact]
        public void EnvironmentFileNamesFollowTheCode()
        {
            Assert.Equal("edn.qa.config", Path.GetFileName(PathRetriever.GetEnvironmentConfigFilePath("QA")));
            // A blank code gives the same file name as no code.
            Assert.Equal("edn.config", Path.GetFileName(PathRetriever.GetEnvironmentConfigFilePath(" ")));
            Assert.Equal("edn.common.config", Path.GetFileName(PathRetriever.GetCommonConfigFilePath()));
        }
    }

    public class ConfigRuleTests
    {
        private readonly List<IConfigIssue> _issues = new List<IConfigIssue>();

        /// <summary>
        /// The same string goes into both UseProxy and Timeout, so one InlineData row drives both
        /// parsing rules.
        /// </summary>
        private CommonConfig Config(string value)
        {
            var config = new CommonConfigBuilder(new EnvironmentHelper()).Create();
            config.UseProxy = value;
            config.Timeout = value;
            return config;
        }

        /// <summary>
        /// Sample traces: " Yes " gives true with no issue. "10" gives UseProxy false with a
        /// Warning and Timeout 10. "0" and "-5" give Timeout 120. An empty value gives false with
        /// an Info issue. Rows with timeout 0 skip the Timeout check, and only issues starting with
        /// "UseProxy" are counted.
        /// </summary>
        [Theory]
        [InlineData(" Yes ", true, 0, null)]
        [InlineData("NO", false, 0, null)]
        [InlineData("10", false, 10, ConfigIssueRank.Warning)]
        [InlineData("0", false, 120, ConfigIssueRank.Warning)]
        [InlineData("-5", false, 120, ConfigIssueRank.Warning)]
        [InlineData("", false, 120, ConfigIssueRank.Info)]
        public void CommonValuesFallBackToDefaultsWithAnIssue(string value, bool useProxy, int timeout, ConfigIssueRank? rank)
        {
            var section = new CommonConfigBuilder(new EnvironmentHelper()).ToSection(Config(value), _issues);
            Assert.Equal(useProxy, section.UseProxy);
            if (timeout > 0) Assert.Equal(timeout, section.Timeout);
            Assert.Equal(rank == null ? 0 : 1, _issues.Count(i => i.Message.StartsWith("UseProxy")));
            if (rank != null) Assert.Equal(rank, _issues.First(i => i.Message.StartsWith("UseProxy")).Rank);
        }

        [Fact]
        public void CommonSectionSurvivesARoundTripAndAnUnknownEnvironmentIsWarned()
        {
            // A default config is converted to a section, edited, converted back with FromSection
            // and re-read.
            var builder = new CommonConfigBuilder(new EnvironmentHelper());
            var section = builder.ToSection(builder.Create(), _issues);
            section.Environment = ServerEnvironment.DEV;
            section.UseProxy = true;
            section.ProxySettings = null;
            var back = builder.ToSection(builder.FromSection(section), _issues);
            Assert.Equal(ServerEnvironment.DEV, back.Environment);
            Assert.True(back.UseProxy);
            // Setting ProxySettings to null survives the round trip as settings with
            // EnableProxyRedirect false, and no issue is raised.
            Assert.False(back.ProxySettings.EnableProxyRedirect);
            Assert.Empty(_issues);

            var config = builder.Create();
            // An unknown environment name falls back to PROD with exactly one Warning.
            config.Environment = "staging";
            Assert.Equal(ServerEnvironment.PROD, builder.ToSection(config, _issues).Environment);
            Assert.Equal(ConfigIssueRank.Warning, Assert.Single(_issues).Rank);
        }

        /// <summary>
        /// Codes are trimmed and matched case-insensitively. Empty and null mean PROD, and an
        /// unknown code gives null instead of a fallback.
        /// </summary>
        [Theory]
        [InlineData(" qa ", ServerEnvironment.QA)]
        [InlineData("Dev", ServerEnvironment.DEV)]
        [InlineData("", ServerEnvironment.PROD)]
        [InlineData(null, ServerEnvironment.PROD)]
        [InlineData("test", null)]
        public void EnvironmentCodesAreRead(string code, ServerEnvironment? expected)
        {
            Assert.Equal(expected, new EnvironmentHelper().GetEnvironment(code));
        }

        [Fact]
        public void EnvironmentCodesAreWritten()
        {
            var helper = new EnvironmentHelper();
            Assert.Equal("QA", helper.GetConfigCode(ServerEnvironment.QA));
            // PROD is written as a null code, which matches how a null code is read.
            Assert.Null(helper.GetConfigCode(ServerEnvironment.PROD));
            // An enum value outside the defined members makes both the code lookup and
            // EnvironmentConfigBuilder.Create throw.
            Assert.Throws<ArgumentOutOfRangeException>(() => helper.GetConfigCode((ServerEnvironment)7));
            Assert.Throws<ArgumentOutOfRangeException>(() => new EnvironmentConfigBuilder(helper).Create((ServerEnvironment)7));
        }

        [Fact]
        public void BlankEnvironmentValuesTakeTheDefaultStagesValues()
        {
            var builder = new EnvironmentConfigBuilder(new EnvironmentHelper());
            var config = builder.Create(ServerEnvironment.QA);
            // The API URL is whitespace only, so it is replaced by the PROD default with one
            // issue. The empty BillingCode is kept as it is, without any issue.
            config.MagellanApiServiceUrl = " ";
            config.BillingCode = "";
            var section = builder.ToSection(config, _issues);
            Assert.Equal(builder.Create(ServerEnvironment.PROD).MagellanApiServiceUrl, section.MagellanApiServiceUrl);
            Assert.Equal(config.MagellanProxyServiceUrl, section.MagellanProxyServiceUrl);
            Assert.Equal("", section.BillingCode);
            Assert.Equal("MagellanApiServiceUrl parameter is not provided so default value will be used", Assert.Single(_issues).Message);
        }

        [Fact]
        public void ProfileDropsUnknownColumnsAndKeepsAMissingOrder()
        {
            var builder = new ProfileConfigBuilder();
            var profile = builder.Create();
            // A new profile has no column order at all, and ToSection turns that null into an
            // empty list.
            Assert.Null(profile.ColumnsOrder);
            Assert.Equal(new[] { "Symbol", "FrequencyShort", "Description", "StartValue", "LastValue", "LastUpDated", "UnitsShort" }, profile.VisibleColumns);
            // "unitsshort" matches UnitsShort regardless of case, and "Unit" is a separate
            // attribute. Only "Colour" is unknown, so it is dropped and reported.
            profile.VisibleColumns = new[] { "unitsshort", "Colour", "Unit" };
            var section = builder.ToSection(profile, _issues);
            Assert.Empty(section.ColumnsOrder);
            Assert.Equal(new[] { TimeSeriesAttribute.UnitsShort, TimeSeriesAttribute.Unit }, section.VisibleColumns);
            Assert.Equal("Visible column name is invalid: Colour", Assert.Single(_issues).Message);
        }
    }

    /// <summary>
    /// GetCommandLine ignores the process and returns whatever text Parse stored last, so each
    /// parse reads the fixed string it was given.
    /// </summary>
    public class CommandLineTests : ICommandLineRetriever
    {
        private string _text;
        public string GetCommandLine(Process process) { return _text; }

        private ICommandLineParameters Parse(string text)
        {
            _text = text;
            return new CommandLineParser(this).CurrentParameters;
        }

        [Fact]
        public void SwitchesAreReadFromTheText()
        {
            // The first, quoted token is the program path. A repeated -u lets the later value
            // ("alice") win, and the quotes around "secret" are removed.
            var p = Parse("\"C:\\Program Files\\Browser.exe\" -u bob -p \"secret\" /close -u alice");
            Assert.Equal("alice", p.Credentials.Login);
            Assert.Equal("secret", p.Credentials.Password);
            Assert.True(p.CloseApplication);
            Assert.False(p.RunApplicationAsInactive);
            // The second command line has the same login and password but different switches, and
            // the assertion requires no restart. A null parameter set always requires one.
            Assert.False(p.IsRestartRequired(Parse("Browser.exe /inactive -p secret -u alice")));
            Assert.True(p.IsRestartRequired(null));
        }

        [Fact]
        public void MissingValuesAndCommandLinesGiveEmptyCredentials()
        {
            // A trailing -u with no value gives an empty login, not null.
            var p = Parse("Browser.exe /inactive -u");
            Assert.Equal("", p.Credentials.Login);
            Assert.True(p.RunApplicationAsInactive);
            Assert.True(p.Credentials.AreEmpty);
            // A null command line gives a null login, and ReadParameters returns null for it.
            Assert.Null(Parse(null).Credentials.Login);
            Assert.Null(new CommandLineParser(this).ReadParameters(null));
        }
    }

    public class ContractTests
    {
        [Fact]
        public void CredentialsAreEmptyOnlyWhenBothAreBlank()
        {
            // The whitespace password alone does not make the credentials empty, because the login
            // is set.
            var c = new Credentials { Login = "alice", Password = " " };
            Assert.False(c.AreEmpty);
            // The copy keeps its values after the original is cleared, so Copy does not share
            // state with it.
            var copy = c.Copy();
            c.Clear();
            Assert.True(c.AreEmpty);
            Assert.Equal("alice", copy.Login);
            Assert.True(new Credentials { Login = "\t", Password = "" }.AreEmpty);
        }

        [Fact]
        public void AttributesBecomeAnNBy2Array()
        {
            var dto = new EViewsTimeSeriesDTO();
            dto.Attributes["freq"] = "M";
            dto.Attributes["obs"] = 12;
            // Each attribute becomes one row of key then value, in the order asserted below. An
            // empty dictionary gives an array with zero rows.
            var a = dto.Attributes.ToBiArray();
            Assert.Equal(new object[,] { { "freq", "M" }, { "obs", 12 } }, a);
            Assert.Equal(0, new Dictionary<string, object>().ToBiArray().GetLength(0));
        }
    }
}
