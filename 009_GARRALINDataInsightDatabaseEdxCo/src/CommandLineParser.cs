/*
 * Reads the current process's command line through a retriever as soon as the parser is built,
 * strips off the executable part, splits the rest into space-separated tokens and fills a
 * parameter object from the switches found among them. A switch's value is the token right after
 * it, and a flag is set when its switch token is present at all.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
	public class CommandLineParser : ICommandLineParser
	{
		private readonly ICommandLineRetriever _retriever;

		public ICommandLineParameters CurrentParameters { get; private set; }
		
		public CommandLineParser(ICommandLineRetriever retriever)
		{
			_retriever = retriever;
			// Runs inside the constructor, so the retriever must already work when the parser is
			// created.
			CurrentParameters = ReadParameters(Process.GetCurrentProcess());
		}
		
		public ICommandLineParameters ReadParameters(Process process)
		{
			if (process == null)
			{
				return null;
			}
			var parameters = new CommandLineParameters();
			string commandLine = _retriever.GetCommandLine(process);
			// When the retriever finds no command line, the parameters keep their constructor
			// defaults.
			if (commandLine != null)
			{
				List<string> commandLineParams = GetCommandLineParameters(commandLine.Trim());
				parameters.Credentials.Login = GetSwitchValue(commandLineParams, CommandLineSwitches.User);
				parameters.Credentials.Password = GetSwitchValue(commandLineParams, CommandLineSwitches.Password);
				// A flag needs no value, so any position in the token list counts as set.
				parameters.RunApplicationAsInactive = FindSwitch(commandLineParams, CommandLineSwitches.Inactive) >= 0;
				parameters.CloseApplication = FindSwitch(commandLineParams, CommandLineSwitches.Close) >= 0;
			}
			return parameters;
		}

		private string GetSwitchValue(List<string> commandLineParams, string commandSwitch)
		{
			int switchIndex = FindSwitch(commandLineParams, commandSwitch);
			// The switch must not be the last token, or there is no value to take; then an empty
			// string comes back, as it does when the switch is absent. The last occurrence wins
			// and surrounding double quotes are trimmed: for tokens X, a, X, "b" and switch X the
			// result is b.
			if (switchIndex >= 0 && switchIndex < commandLineParams.Count - 1)
			{
				return commandLineParams[switchIndex + 1].Trim('\"');
			}
			return "";
		}

		private int FindSwitch(List<string> commandLineParams, string commandSwitch)
		{
			// Matching is on whole tokens with ordinary string equality, so case and exact
			// spelling matter.
			return commandLineParams.LastIndexOf(commandSwitch);
		}

		private static List<string> GetCommandLineParameters(string commandLine)
		{
			// A quoted executable ends at its closing quote, otherwise at the first space: for "a
			// b.exe" A the closing quote is at index 8, leaving " A" and the tokens [A]. A line
			// with no space, or an unclosed quote, gives an empty list. Tokens are split at every
			// space, so quotes do not group words.
			int asmEndPos = commandLine.StartsWith("\"") ? commandLine.IndexOf('"', 1) : commandLine.IndexOf(' ');
			string paramsPart = (asmEndPos >= 0) ? commandLine.Substring(asmEndPos + 1) : string.Empty;
			return new List<string>(paramsPart.Split(new [] {" "}, StringSplitOptions.RemoveEmptyEntries));
		}
	}
}
