/*
 * Looks up a process's full command line through a WMI query on Win32_Process filtered by its
 * process id.
 */
using System.Diagnostics;
using System.Management;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class CommandLineRetriever : ICommandLineRetriever
	{
		public string GetCommandLine(Process process)
		{
			var wmiQuery = string.Format("select CommandLine, ExecutablePath, Name from Win32_Process where ProcessId='{0}'", process.Id);
			using (var searcher = new ManagementObjectSearcher(wmiQuery))
			using (var results = searcher.Get())
			{
				foreach (var item in results)
				{
					// Only the first matching row is read; null comes back when no row matches or
					// the property has no value.
					return (string)item["CommandLine"];
				}
			}
			return null;
		}
	}
}
