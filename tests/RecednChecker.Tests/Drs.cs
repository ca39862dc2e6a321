using System;
using System.IO;
using System.Linq;

namespace RecednChecker.Tests
{
    /// <summary>
    /// A DRS installation in a temp folder, made from the sample tree stubs/drs: drs\win3 holds
    /// RecednChecker.dll with the stand-ins beside it (this test's output folder), drs.ini,
    /// RecednChecker.xml and the masters; drs\rece the claim files. The receipt program loads the
    /// library from drs\win3, so each Domain() is an AppDomain based there; the working folder is
    /// the folder that holds drs.
    /// </summary>
    public sealed class Drs : IDisposable
    {
        public readonly string Root = Path.Combine(Path.GetTempPath(), "recedn" + Guid.NewGuid().ToString("N"));
        public string Win3 { get { return Path.Combine(Root, "drs", "win3"); } }
        public string Rece { get { return Path.Combine(Root, "drs", "rece"); } }
        readonly string oldDir = Environment.CurrentDirectory;
        AppDomain domain;

        public Drs(int yakkyoku, int skipRecednMasterInstall = 1)
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(dir, "Enterprise.sln"))) dir = Path.GetDirectoryName(dir);
            Copy(Path.Combine(dir, "stubs", "drs"), Path.Combine(Root, "drs"));
            foreach (string f in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(f => f.EndsWith(".dll") || f.EndsWith(".config") || f.EndsWith(".so")))
                File.Copy(f, Path.Combine(Win3, Path.GetFileName(f)), true);
            File.WriteAllText(Path.Combine(Win3, "drs.ini"), string.Format(
                "[madoguchi]\nYAKKYOKU={0}\n[getu]\nSkipRecednMasterInstall={1}\nRecednMasterURL={2}/\n",
                yakkyoku, skipRecednMasterInstall, new Uri(Path.Combine(Root, "server")).AbsoluteUri));
            Environment.CurrentDirectory = Root;
        }

        static void Copy(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string f in Directory.GetFiles(from)) File.Copy(f, Path.Combine(to, Path.GetFileName(f)));
            foreach (string d in Directory.GetDirectories(from)) Copy(d, Path.Combine(to, Path.GetFileName(d)));
        }

        /// <summary>A new AppDomain based in drs\win3 (so with fresh master caches) and the host T in it.</summary>
        public T Domain<T>() where T : MarshalByRefObject
        {
            if (domain != null) AppDomain.Unload(domain);
            domain = AppDomain.CreateDomain("drs", null, new AppDomainSetup { ApplicationBase = Win3 });
            return (T)domain.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName);
        }

        public void Dispose()
        {
            if (domain != null) AppDomain.Unload(domain);
            Environment.CurrentDirectory = oldDir;
            Directory.Delete(Root, true);
        }
    }
}
