// Stand-in for the Windows Script Host shell object (ProgId "WScript.Shell"; the interop's WshShell and
// WshShellClass): CreateShortcut opens a shortcut (.lnk) file, Run starts a program.
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [ProgId("WScript.Shell")]
    public class WshShell
    {
        /// <summary>The shortcut at PathLink, read from the file when it exists; its Save writes the file.</summary>
        public object CreateShortcut(string PathLink)
        {
            return new WshShortcut(PathLink);
        }

        /// <summary>
        /// Starts Command (the program, quoted when it holds blanks, then its arguments) in the current
        /// folder. With WaitOnReturn it waits and returns the program's exit code, else it returns 0.
        /// There are no windows to style here, so WindowStyle is taken and not used.
        /// </summary>
        public int Run(string Command, int WindowStyle = 1, bool WaitOnReturn = false)
        {
            string command = Environment.ExpandEnvironmentVariables(Command).Trim();
            int end = command.StartsWith("\"") ? command.IndexOf('"', 1) : command.IndexOf(' ');
            if (end < 0) end = command.Length;
            string file = command.Substring(0, end).Trim('"');
            string arguments = end < command.Length ? command.Substring(end + 1).Trim() : "";
            using (Process process = Process.Start(new ProcessStartInfo(file, arguments) { UseShellExecute = false }))
            {
                if (!WaitOnReturn) return 0;
                process.WaitForExit();
                return process.ExitCode;
            }
        }
    }

    public class WshShellClass : WshShell
    {
    }
}
