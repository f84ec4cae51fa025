/*
 * Holds the credentials and two flags read from a process command line, and decides whether a new
 * set of parameters differs enough from this one to need a restart.
 */
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class CommandLineParameters : ICommandLineParameters
	{
		public ICredentials Credentials { get; set; }
		public bool CloseApplication { get; set; }
		public bool RunApplicationAsInactive { get; set; }

		public CommandLineParameters()
		{
			Credentials = new Credentials();
		}

		/// <summary>
		/// Returns false only when the other set is non-null and both login and password are equal
		/// strings, so a null argument always asks for a restart.
		/// </summary>
		public bool IsRestartRequired(ICommandLineParameters parameters)
		{
			if (parameters != null && (Credentials.Login == parameters.Credentials.Login && Credentials.Password == parameters.Credentials.Password))
			{
				return false;
			}
			return true;
		}
	}
}
