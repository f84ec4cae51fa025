/*
 * Holds the literal switch strings recognised on the command line, which use both dash and slash
 * prefixes.
 */
namespace GARRALIN.DataInsight.Database.Edx.Configuration
{
    public class CommandLineSwitches
    {
        public const string User = "-u";
        public const string Password = "-p";
        public const string Inactive = "/inactive";
        public const string Close = "/close";
    }
}
