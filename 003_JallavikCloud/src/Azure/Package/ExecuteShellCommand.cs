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
            // The command name is split off from its arguments before the process is started.
            Process cmd = new Process();
            var startInfo = CreateStartInfo(command);
            startInfo.WorkingDirectory = workingDir;

            cmd.StartInfo = startInfo;
            cmd.Start();
            if (waitForExit)
            {
                // Waiting blocks with no timeout until the process exits.
                cmd.WaitForExit();
            }
        }

        private static ProcessStartInfo CreateStartInfo(string command)
        {
            string text = command.Trim();
            if (text.StartsWith("\""))
            {
                int close = text.IndexOf('"', 1);
                if (close > 0)
                {
                    return new ProcessStartInfo(text.Substring(1, close - 1), text.Substring(close + 1).Trim());
                }
                return new ProcessStartInfo(text.Trim('"'));
            }
            int split = text.IndexOf(' ');
            return split < 0
                ? new ProcessStartInfo(text)
                : new ProcessStartInfo(text.Substring(0, split), text.Substring(split + 1).Trim());
        }
    }
}
