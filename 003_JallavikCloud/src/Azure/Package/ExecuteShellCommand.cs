using System.Diagnostics ;

namespace Jallavik.Cloud.Azure.Package
{
    internal static class ExecuteShellCommand {
        /// <summary>
        /// Execute the command Synchronously.
        /// </summary>
        /// <param name="command">The command name and all required parameters.</param>
        /// <param name="workingDir">The working directory.</param>
        public static void Execute(string command, bool waitForExit = true, string workingDir = null)
        {
            // No arguments are split off, so the whole string is used as the file name to start.
            Process cmd = new Process();
            var startInfo = new ProcessStartInfo(command);
            startInfo.WorkingDirectory = workingDir;

            cmd.StartInfo = startInfo;
            cmd.Start();
            if (waitForExit)
            {
                // Waiting blocks with no timeout until the process exits.
                cmd.WaitForExit();
            }
        }
    }
}
