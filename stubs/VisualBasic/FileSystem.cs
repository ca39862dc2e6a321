// Stand-in for Microsoft.VisualBasic's FileSystem.ChDrive, which throws on Mono (no drive letters on
// Linux: one root, so there is no drive to change to). Compiled into 011_telvevio, whose namespace it
// joins so that its FileSystem calls bind here; on Windows, and for ChDir, it hands on to the runtime.
namespace telvevio
{
    static class FileSystem
    {
        public static void ChDrive(string Drive)
        {
            if (System.IO.Path.VolumeSeparatorChar == ':') Microsoft.VisualBasic.FileSystem.ChDrive(Drive);
        }

        public static void ChDir(string Path) => Microsoft.VisualBasic.FileSystem.ChDir(Path);
    }
}
