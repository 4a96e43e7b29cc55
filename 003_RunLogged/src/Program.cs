/*
 * Re-parses the raw process command line instead of using args, so the arguments after the log
 * path and executable reach the child exactly as typed. The program's own name, the log path and
 * the executable are peeled off in turn, and the rest goes to Runner.Execute with the unquoted log
 * path. The child's exit code is returned, and 255 marks a usage error or any exception.
 */
using System;
using System.IO;
using System.Text;

namespace RunLogged {

    class Program {
        enum ParsePart {
            FirstArgument,
            RemainingArguments
        }

        static int Main(string[] args) {
            if (args.Length < 2) {
                Console.WriteLine("Usage: RunLogged.exe \"Log.DPNE\" \"ProgramExe.DPNE\" [Arguments for ProgramExe]");
                return 255;
            }

            try {
                string firstArg, executable;
                string commandLineArgs = GetCommandLineArguments();
                // The inner call takes the log path off the front and the outer call takes the
                // executable; the executable keeps any quotes it had.
                string remainingArgsString = ParseFirstArgumentReturnRemainingArguments(ParseFirstArgumentReturnRemainingArguments(commandLineArgs, out firstArg), out executable);
                FileInfo logFileInfo = new FileInfo(RemoveQuotes(firstArg));
                return Runner.Execute(executable, remainingArgsString, logFileInfo);
            }
            catch (Exception ex) {
                Console.Error.WriteLine("Exception: {0}", ex.Message);
                return 255;
            }

        }

        private static string GetCommandLineArguments() {
            string firstArgument;
            return ParseFirstArgumentReturnRemainingArguments(Environment.CommandLine, out firstArgument);
        }

        /// <summary>
        /// Splits at the first space outside a leading quoted span: for "\"a b.log\" x.exe -v" the
        /// first argument is "\"a b.log\"", with its quotes kept, and the remainder is "x.exe -v".
        /// The separating space is dropped, both parts are trimmed, and an empty input makes
        /// chars[0] throw.
        /// </summary>
        private static string ParseFirstArgumentReturnRemainingArguments(string arguments_p, out string firstArgument_pr) {
            firstArgument_pr = null;
            char[] chars = arguments_p.Trim().ToCharArray();
            StringBuilder result = new StringBuilder();
            StringBuilder remainder = new StringBuilder();

            ParsePart parsePart = ParsePart.FirstArgument;
            bool quoted = chars[0] == '"';
            foreach (char c in chars) {
                switch (parsePart) {
                    case ParsePart.FirstArgument:
                        if (result.Length > 0 && quoted) {
                            if (c == '"') { quoted = false; }
                        } else if (c == ' ') {
                            parsePart = ParsePart.RemainingArguments;
                            continue;
                        }
                        result.Append(c);
                        break;
                }
                switch (parsePart) {
                    case ParsePart.RemainingArguments:
                        remainder.Append(c);
                        break;
                }
            }
            firstArgument_pr = result.ToString().Trim();
            return remainder.ToString().Trim();
        }

        private static string RemoveQuotes(string from) {
            return from.Trim(new char[] { '"' });
        }
    }
}
