// Stand-in for the older version's SWHDCovRun.exe (its coverage-study and map engine), which
// the study-task program starts from the install folder. This plain program runs no study and
// draws no map: it appends the arguments it got, as one line, to SWHDCovRun.args.txt in its
// working folder and exits with 0. It checks and makes no licence.
using System;
using System.IO;

namespace SWHDCovRun
{
    internal static class Program
    {
        internal const string ArgumentsFile = "SWHDCovRun.args.txt";

        private static int Main(string[] args)
        {
            File.AppendAllText(Path.Combine(Environment.CurrentDirectory, ArgumentsFile),
                string.Join(" ", args) + Environment.NewLine);
            return 0;
        }
    }
}
