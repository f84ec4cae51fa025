// Example: loads the configuration files from a copy of the given folder, prints the issues found and the
// sections, saves the profile, then parses a command line given as text.
// Usage: ConfigExample.exe configFolder "commandLine"
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using GARRALIN.DataInsight.Database.Edx.Configuration;

namespace ConfigExample
{
    /// <summary>
    /// Copies the given configuration folder into a temporary folder named after the process ID and
    /// points XDG_CONFIG_HOME at it. It then loads the common, environment and profile
    /// configurations through a ConfigProvider that is given PrintingReporter for any issues. Next
    /// it moves the first visible profile column to the end, saves the profile, lists the resulting
    /// files and deletes the temporary folder. Finally it parses the second argument as a command
    /// line through TextRetriever and prints the exception type and message if building the WMI
    /// retriever or reading the executable path throws.
    /// </summary>
    class PrintingReporter : IConfigIssuesReporter
    {
        public void Report(System.Collections.Generic.IList<IConfigIssue> issues)
        {
            Console.WriteLine("{0} issue(s)", issues.Count);
            foreach (var issue in issues) Console.WriteLine("  {0}: {1}", issue.Rank, issue.Message);
        }
    }

    class TextRetriever : ICommandLineRetriever
    {
        private readonly string _text;
        public TextRetriever(string text) { _text = text; }
        /// <summary>
        /// The process argument is ignored, so the parser gets the same text whatever process it
        /// asks about.
        /// </summary>
        public string GetCommandLine(Process process) { return _text; }
    }

    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: ConfigExample.exe configFolder \"commandLine\"");
                return 2;
            }
            // The files live under the application data folder, which Mono takes from XDG_CONFIG_HOME;
            // a copy is used so the given folder stays as it is.
            string work = Path.Combine(Path.GetTempPath(), "config-example-" + Process.GetCurrentProcess().Id);
            foreach (var file in Directory.GetFiles(args[0], "*", SearchOption.AllDirectories))
            {
                // The relative part is cut after the source folder with trailing slashes trimmed
                // plus one separator: for folder 'cfg/' and a file listed as 'cfg/sub/a.xml',
                // 'cfg' has length 3, Substring(4) gives 'sub/a.xml', and the copy lands at
                // work/sub/a.xml.
                var target = Path.Combine(work, file.Substring(args[0].TrimEnd('/').Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(file, target);
            }
            // Set before any configuration path is resolved below, so the printed path and the
            // files loaded and saved are those of the copy.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", work);
            Console.WriteLine("== common config: " + PathRetriever.GetCommonConfigFilePath());

            var helper = new EnvironmentHelper();
            // One EnvironmentHelper instance is shared by the common and environment builders and
            // by ConfigFileAccess.
            var access = new ConfigFileAccess(new ConfigSerializer<CommonConfig>(), new ConfigSerializer<EnvironmentConfig>(),
                new ConfigSerializer<ProfileConfig>(), new CommonConfigBuilder(helper), new EnvironmentConfigBuilder(helper),
                new ProfileConfigBuilder(), helper);
            var provider = new ConfigProvider(access, new PrintingReporter());
            Console.WriteLine("== load");
            provider.Load();
            var common = provider.CommonConfig;
            Console.WriteLine("environment {0}, proxy {1}, detect proxy {2}, timeout {3}, connection timeout {4}, series per read {5}",
                common.Environment, common.UseProxy, common.DetectProxySettings, common.Timeout, common.ConnectionTimeout, common.SeriesPerEViewsRead);
            Console.WriteLine("proxy server '{0}' port '{1}' redirect {2} no keep-alive {3}", common.ProxySettings.Server,
                common.ProxySettings.Port, common.ProxySettings.EnableProxyRedirect, common.ProxySettings.DisableKeepAlive);
            var env = provider.EnvironmentConfig;
            Console.WriteLine("application {0}, billing {1}, proxy service {2}, api service {3}",
                env.ApplicationName, env.BillingCode, env.MagellanProxyServiceUrl, env.MagellanApiServiceUrl);
            Console.WriteLine("columns order: " + string.Join(", ", provider.ProfileConfig.ColumnsOrder));
            Console.WriteLine("visible columns: " + string.Join(", ", provider.ProfileConfig.VisibleColumns));

            Console.WriteLine("== save profile (first visible column moved to the end)");
            var visible = provider.ProfileConfig.VisibleColumns;
            // Rotates the list that VisibleColumns returned, so A, B, C becomes B, C, A; with no
            // columns nothing moves and SaveProfile still runs.
            if (visible.Count > 0) { var first = visible[0]; visible.RemoveAt(0); visible.Add(first); }
            provider.SaveProfile();
            Console.WriteLine(File.ReadAllText(PathRetriever.GetProfileConfigFilePath()));
            Console.WriteLine("== files now in " + work);
            // Sorted so the listing order does not depend on the order the file system returns.
            foreach (var file in Directory.GetFiles(work, "*", SearchOption.AllDirectories).OrderBy(f => f))
                Console.WriteLine("  " + file.Substring(work.Length + 1));
            // The variable set above still names this folder after it is deleted.
            Directory.Delete(work, true);

            Console.WriteLine("== command line: " + args[1]);
            var parameters = new CommandLineParser(new TextRetriever(args[1])).CurrentParameters;
            Console.WriteLine("login '{0}' password '{1}' empty {2} inactive {3} close {4}", parameters.Credentials.Login,
                parameters.Credentials.Password, parameters.Credentials.AreEmpty, parameters.RunApplicationAsInactive, parameters.CloseApplication);
            Console.WriteLine("restart needed against no login: {0}", parameters.IsRestartRequired(new CommandLineParameters()));

            Console.WriteLine("== Windows-only parts");
            // Built only to see whether constructing the parser with the WMI retriever throws;
            // nothing is printed when it does not.
            try { new CommandLineParser(new CommandLineRetriever()); }
            catch (Exception ex) { Console.WriteLine("CommandLineRetriever (WMI): {0}: {1}", ex.GetType().Name, ex.Message); }
            try { Console.WriteLine(PathRetriever.GetExePath()); }
            catch (Exception ex) { Console.WriteLine("PathRetriever.GetAsmDir: {0}: {1}", ex.GetType().Name, ex.Message); }
            return 0;
        }
    }
}
