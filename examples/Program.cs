/*
 * Picks one example by the first command-line argument and returns that example's exit code; any
 * other argument prints the usage line and returns 1.
 */
using System;

namespace Examples
{
    /// <summary>
    /// Runs the README's example of one part, named by the first argument.
    /// </summary>
    public static class Program
    {
        public static int Main(string[] args)
        {
            // A missing argument becomes the empty string, which matches no case and so reaches
            // the usage branch.
            string part = args.Length > 0 ? args[0] : "";
            switch (part)
            {
                case "scripts": return ScriptsExample.Run();
                case "transport": return TransportExample.Run();
                case "reports": return ReportsExample.Run();
                case "dto": return DtoExample.Run();
                case "cloud": return CloudExample.Run();
                default:
                    Console.Error.WriteLine("usage: Examples <part>");
                    return 1;
            }
        }
    }
}
