/*
 * Runs an executable with redirected output, echoing every non-empty stdout and stderr line to
 * both the console and a log file, and returns the child's exit code. The console shows a coloured
 * banner around the child's output, which is not written to the log.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace RunLogged {
    public class Runner {
        public static int Execute(string toRunExecutable_p, string toRunArguments_p, FileInfo logFileInfo_p) {
            // Overwritten by the child's exit code after WaitForExit; an exception from starting
            // the process propagates instead.
            int toRunExit = 254;
            // CreateText creates the log or overwrites an existing one, and AutoFlush below puts
            // each line on disk as soon as it is written.
            using (StreamWriter logStream = logFileInfo_p.CreateText()) {
                using (Process proc = new Process()) {
                    logStream.AutoFlush = true;

                    string toRunOutputHeader = "!!~~~~~~~~~~~~~~~~~~~~~~~~ ShellExecute Output Start  ~~~~~~~~~~~~~~~~~~~~~~~~!!";
                    string toRunOutputFooter = "!!~~~~~~~~~~~~~~~~~~~~~~~~ ShellExecute Output End    ~~~~~~~~~~~~~~~~~~~~~~~~!!";
                    Console.ForegroundColor = ConsoleColor.Magenta;
                    Console.WriteLine($"!--- RunLogged.exe Start........: {DateTime.Now} -------------------------!");
                    Console.WriteLine($"Executable......................: {toRunExecutable_p}");
                    Console.WriteLine($"LogTo File......................: {logFileInfo_p.FullName}");

                    Console.ForegroundColor = ConsoleColor.White;
                    Console.BackgroundColor = ConsoleColor.DarkMagenta;
                    Console.WriteLine(toRunOutputHeader);

                    // UseShellExecute must be false for the redirect flags to take effect.
                    proc.StartInfo = new ProcessStartInfo(toRunExecutable_p, toRunArguments_p) {
                        UseShellExecute = false,
                        RedirectStandardOutput = true,
                        RedirectStandardError = true
                    };
                    proc.OutputDataReceived += (s, e) => {
                        OutputStreamBuffer(e.Data, logStream);
                    };
                    proc.ErrorDataReceived += (s, e) => {
                        OutputStreamBuffer(e.Data, logStream);
                    };

                    proc.EnableRaisingEvents = true;

                    Console.ResetColor();    
                    proc.Start();
                    proc.BeginOutputReadLine();
                    proc.BeginErrorReadLine();
                    // With asynchronous reads started, the parameterless WaitForExit also waits
                    // for both streams to reach end of file, so the footer follows all echoed
                    // lines.
                    proc.WaitForExit();

                    toRunExit = proc.ExitCode;
                    Console.ForegroundColor = ConsoleColor.White;
                    Console.BackgroundColor = ConsoleColor.DarkMagenta;
                    Console.WriteLine(toRunOutputFooter);
                    Console.ResetColor();

                    Console.ForegroundColor = ConsoleColor.Magenta;
                    Console.WriteLine($"!--- RunLogged.exe End..........: {DateTime.Now} process output: please see textlines between 'ShellExecute Output Start-End' ---!");
                    Console.ResetColor();


                    logStream.Close();
                }
            }
            return toRunExit;
        }

        /// <summary>
        /// Called from the stdout and stderr handlers, which can run on different threads; the lock
        /// stops their lines interleaving. Null (stream end) and empty lines are skipped, so the
        /// child's blank lines are not logged.
        /// </summary>
        private static void OutputStreamBuffer(string newOutput, StreamWriter fileStream) {
            if (!string.IsNullOrEmpty(newOutput)) {
                lock (fileStream) {
                    Console.WriteLine(newOutput);
                    fileStream.WriteLine(newOutput);
                }
            }
        }
    }
}
