/*
 * Builds file system paths for the application: folders and files next to the running assembly,
 * and configuration, log and cache files under a per-user application data folder named after the
 * company and product. Every configuration file is named "edn", a suffix and ".config" in that
 * folder.
 */
using System;
using System.IO;
using System.Reflection;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class PathRetriever
	{
		private const Environment.SpecialFolder ApplicationDataFolder = Environment.SpecialFolder.ApplicationData;
		public const string BrowserName = "Browser";
		private const string CompanyName = "Northwind Economics";
		private const string ProductName = "EViews Data Navigation";
		private const string CacheFolderName = "Cache";

		public static string GetAsmDir()
		{
			// CodeBase is a URI string, so only its directory part is kept and then turned back
			// into a local file path through Uri.LocalPath.
			string codeBase = Assembly.GetExecutingAssembly().CodeBase;
			string asmDir = Path.GetDirectoryName(codeBase);
			return new Uri(asmDir).LocalPath;
		}

		public static string GetLibDir()
		{
			// The SQLite library file lives in a Library subfolder next to the assembly.
			return Path.Combine(GetAsmDir(), @"Library\library.sqlite");
		}

		public static string GetExePath()
		{
			// The browser program sits in a Browser subfolder, as Browser.exe.
			return Path.Combine(GetExeDir(), string.Format("{0}.exe", BrowserName));
		}

		public static string GetExeDir()
		{
			return Path.Combine(GetAsmDir(), BrowserName);
		}

		private static string GetConfigFilePath(Environment.SpecialFolder folderType, string fileSuffix)
		{
			// A suffix of ".common" gives edn.common.config, and an empty suffix gives edn.config.
			return Path.Combine(GetApplicationDataPath(folderType), string.Format("{0}{1}.config", "edn", fileSuffix));
		}

		private static string GetApplicationDataPath(Environment.SpecialFolder folderType)
		{
			// The company folder and then the product folder are nested under the special folder.
			string folder = Environment.GetFolderPath(folderType);
			folder = Path.Combine(folder, CompanyName);
			folder = Path.Combine(folder, ProductName);
			return folder;
		}

		public static string GetCacheFolderPath()
		{
			return Path.Combine(GetApplicationDataPath(Environment.SpecialFolder.ApplicationData), CacheFolderName);
		}

		public static string GetLogFilePath()
		{
			// The log configuration uses the same naming, ending in edn.log4net.config.
			return GetConfigFilePath(Environment.SpecialFolder.ApplicationData, ".log4net");
		}

		public static string GetProfileConfigFilePath()
		{
			return GetConfigFilePath(Environment.SpecialFolder.ApplicationData, ".profile");
		}

		public static string GetCommonConfigFilePath()
		{
			return GetConfigFilePath(Environment.SpecialFolder.ApplicationData, ".common");
		}

		public static string GetEnvironmentConfigFilePath(string environmentCode)
		{
			// An environment code ABC becomes edn.abc.config; a blank code falls back to
			// edn.config.
			return GetConfigFilePath(Environment.SpecialFolder.ApplicationData, ConvertToEnvironmentFileNamePart(environmentCode));
		}

		private static string ConvertToEnvironmentFileNamePart(string environmentCode)
		{
			if (!environmentCode.IsBlank())
			{
				return string.Format(".{0}", environmentCode.ToLower());
			}
			return string.Empty;
		}
	}
}
