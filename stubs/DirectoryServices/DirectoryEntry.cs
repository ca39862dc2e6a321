// Stand-in for System.DirectoryServices' DirectoryEntry on the WinNT provider, which Mono lacks
// ("WinNT://" throws there): the accounts of a machine are the host's. Here "WinNT://<machine>" is
// this machine, and its children are its user accounts from /etc/passwd (schema class "User").
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace System.DirectoryServices
{
    public class DirectoryEntry
    {
        readonly string path;

        public DirectoryEntry(string path)
        {
            this.path = path;
        }

        public string Name { get; private set; }

        public string SchemaClassName { get; private set; }

        public IEnumerable<DirectoryEntry> Children
        {
            get
            {
                if (!path.StartsWith("WinNT://", StringComparison.OrdinalIgnoreCase)) throw new NotSupportedException(path);
                return File.ReadAllLines("/etc/passwd")
                    .Select(line => line.Split(':'))
                    .Where(f => f.Length > 5)
                    .Select(f => new DirectoryEntry(path + "/" + f[0]) { Name = f[0], SchemaClassName = "User" })
                    .ToList();
            }
        }
    }
}
