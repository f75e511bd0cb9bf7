using System.Collections.Generic;
using System.Text;

namespace SelnoTix.Utility.ASStringUtility
{
    /// <summary>
    /// Splits one command line into its arguments the way a started program receives them in
    /// Main: whitespace separates arguments, double quotes group, and backslashes escape a quote
    /// only when they stand right before it (2n backslashes + quote give n backslashes and a
    /// group toggle, 2n+1 give n backslashes and a literal quote).
    /// </summary>
    public static class CommandLineExtensions
    {
        public static string[] ToCommandLineArray(this string commandLine)
        {
            var result = new List<string>();
            if (string.IsNullOrEmpty(commandLine))
                return result.ToArray();

            var current = new StringBuilder();
            bool inQuotes = false;
            bool hasArgument = false;
            int i = 0;
            while (i < commandLine.Length)
            {
                char c = commandLine[i];
                if (c == '\\')
                {
                    int backslashes = 0;
                    while (i < commandLine.Length && commandLine[i] == '\\')
                    {
                        backslashes++;
                        i++;
                    }
                    if (i < commandLine.Length && commandLine[i] == '"')
                    {
                        current.Append('\\', backslashes / 2);
                        if (backslashes % 2 == 1)
                        {
                            current.Append('"');
                            i++;
                        }
                    }
                    else
                    {
                        current.Append('\\', backslashes);
                    }
                    hasArgument = true;
                    continue;
                }

                if (c == '"')
                {
                    inQuotes = !inQuotes;
                    hasArgument = true;
                }
                else if (char.IsWhiteSpace(c) && !inQuotes)
                {
                    if (hasArgument)
                    {
                        result.Add(current.ToString());
                        current.Clear();
                        hasArgument = false;
                    }
                }
                else
                {
                    current.Append(c);
                    hasArgument = true;
                }
                i++;
            }

            if (hasArgument)
                result.Add(current.ToString());

            return result.ToArray();
        }
    }
}
