/*
 * Runs the built RunLogged.exe under mono as a child process and checks its exit code, its
 * combined console output and the log file it writes. Each test makes a fresh temporary directory
 * with TempDir, passes a quoted argument string to Run, and asserts on what comes back.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace RunLogged.Tests {
    // Starts the built RunLogged.exe as its users do: mono RunLogged.exe "log file" program [arguments]
    public class RunLoggedTests {
        static readonly string Exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RunLogged.exe");

        static int Run(string arguments, out string console) {
            var psi = new ProcessStartInfo("mono", "\"" + Exe + "\" " + arguments) {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            using (var p = Process.Start(psi)) {
                // Stderr is drained asynchronously while stdout is read to the end, so neither
                // pipe can fill and stall the child; console holds stdout then stderr, not their
                // interleaved order.
                string err = p.StandardError.ReadToEndAsync().Result;
                console = p.StandardOutput.ReadToEnd() + err;
                p.WaitForExit();
                return p.ExitCode;
            }
        }

        /// <summary>
        /// The default prefix ends in a space, so these paths test the quoting the callers add; the
        /// GUID keeps each directory unique.
        /// </summary>
        static string TempDir(string prefix = "runlogged ") {
            string dir = Path.Combine(Path.GetTempPath(), prefix + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void MirrorsOutputToConsoleAndLogAndReturnsExitCode() {
            string dir = TempDir();
            string script = Path.Combine(TempDir("runlogged-prog-"), "prog.sh");
            // One run covers argument passing, both output streams and exit code 7.
            File.WriteAllText(script, "#!/bin/sh\necho \"out $1 $2\"\necho err-line 1>&2\nexit 7\n");
            Process.Start("chmod", "+x \"" + script + "\"").WaitForExit();
            string log = Path.Combine(dir, "the log.txt");

            int rc = Run($"\"{log}\" \"{script}\" alpha beta", out string console);

            Assert.Equal(7, rc);
            Assert.Contains("out alpha beta", console);
            Assert.Contains("err-line", console);
            string logged = File.ReadAllText(log);
            Assert.Contains("out alpha beta", logged);
            Assert.Contains("err-line", logged);
        }

        [Fact]
        public void FewerThanTwoArgumentsPrintsUsageAndReturns255() {
            int rc = Run("onlyone.log", out string console);
            Assert.Equal(255, rc);
            Assert.Contains("Usage: RunLogged.exe", console);
        }

        [Fact]
        public void ProgramThatCannotStartPrintsExceptionAndReturns255() {
            string log = Path.Combine(TempDir(), "log.txt");
            // The program path does not exist, so starting it fails.
            int rc = Run($"\"{log}\" /no/such/program", out string console);
            Assert.Equal(255, rc);
            Assert.Contains("Exception: ", console);
        }
    }
}
