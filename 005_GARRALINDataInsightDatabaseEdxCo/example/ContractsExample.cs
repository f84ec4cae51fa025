// Example: credentials from a login and a password, and a series' attributes (name=value) as the n-by-2 array.
// Usage: ContractsExample.exe login password [name=value ...]
using System;
using GARRALIN.DataInsight.Database.Edx.Contracts;

namespace ContractsExample
{
    /// <summary>
    /// Builds credentials from the first two arguments and prints their blank and empty checks. It
    /// copies them, clears the original and prints both. It then gathers the remaining name=value
    /// arguments into a series' attributes and prints them through the two-column array form. It
    /// returns 2, printing the usage, when fewer than two arguments are given.
    /// </summary>
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.WriteLine("usage: ContractsExample.exe login password [name=value ...]");
                return 2;
            }
            ICredentials credentials = new Credentials { Login = args[0], Password = args[1] };
            Console.WriteLine("login blank {0}, password blank {1}, credentials empty {2}",
                credentials.Login.IsBlank(), credentials.Password.IsBlank(), credentials.AreEmpty);
            ICredentials copy = credentials.Copy();
            credentials.Clear();
            Console.WriteLine("after Clear: empty {0}; the copy keeps login '{1}', empty {2}", credentials.AreEmpty, copy.Login, copy.AreEmpty);

            var series = new EViewsTimeSeriesDTO { EViewsId = args[0] + "_series" };
            for (int k = 2; k < args.Length; k++)
            {
                int eq = args[k].IndexOf('=');
                // IndexOf finds the first '=', so 'a=b=c' stores name 'a' with value 'b=c'. The eq
                // > 0 test also skips '=x', whose name would be empty.
                if (eq > 0) series.Attributes[args[k].Substring(0, eq)] = args[k].Substring(eq + 1);
                else Console.WriteLine("skipped '{0}': no name=value", args[k]);
            }
            object[,] table = series.Attributes.ToBiArray();
            Console.WriteLine("attributes of {0}: {1} by {2}", series.EViewsId, table.GetLength(0), table.GetLength(1));
            for (int k = 0; k < table.GetLength(0); k++)
                Console.WriteLine("  {0} = {1}", table[k, 0], table[k, 1]);
            return 0;
        }
    }
}
