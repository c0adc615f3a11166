// Stand-in for RALVONO.Common.CSharp.GACManagedAccess, the maker's library for the global assembly
// cache, which is not in this tree. It holds only the members that RALVONO.Common.Core calls and
// hands the work on to Mono's gacutil. The RALVONO_GAC_ROOT environment variable points it at a
// private GAC root (gacutil -root), so that tests leave the machine's GAC alone.
using System;
using System.Diagnostics;

namespace RALVONO.Common.CSharp.GACManagedAccess
{
    public enum AssemblyCommitFlags
    {
        Default = 1,
        Force = 2
    }

    public static class AssemblyCache
    {
        // Installs the strong-named assembly at assemblyPath; Force replaces an installed one.
        // A failure throws with gacutil's output.
        public static void InstallAssembly(string assemblyPath, object reference, AssemblyCommitFlags flags)
        {
            string arguments = "-i \"" + assemblyPath + "\"";
            if (flags == AssemblyCommitFlags.Force)
                arguments += " -f";

            string root = Environment.GetEnvironmentVariable("RALVONO_GAC_ROOT");
            if (!string.IsNullOrEmpty(root))
                arguments += " -root \"" + root + "\"";

            ProcessStartInfo startInfo = new ProcessStartInfo("gacutil", arguments);
            startInfo.UseShellExecute = false;
            startInfo.RedirectStandardOutput = true;
            startInfo.RedirectStandardError = true;
            using (Process process = Process.Start(startInfo))
            {
                string output = process.StandardOutput.ReadToEnd() + process.StandardError.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0)
                    throw new ApplicationException(output.Trim());
            }
        }
    }
}
