/*
 * Exits with code 0, first printing the working directory and raw command line when " /v" appears
 * in it, in any case.
 */
using System;
using System.Text.RegularExpressions;

namespace DummyService
{
    class Program
    {
        static int Main(string[] args)
        {
            // Searching the whole raw string rather than args means " /verbose" also matches.
            if (Regex.IsMatch(Environment.CommandLine, " /v", RegexOptions.IgnoreCase))
            {
                Console.WriteLine("Current directory: '{0}'", Environment.CurrentDirectory);
                Console.WriteLine("{0}", Environment.CommandLine);
            }

            return 0;
        }
    }
}
