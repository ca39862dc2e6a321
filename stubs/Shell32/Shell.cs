// Stand-in for the Windows shell's automation objects (the Shell32 interop; ProgId "Shell.Application")
// as far as the callers use them to unpack zip files: Shell.NameSpace gives the Folder of a folder or of
// a zip file, Folder.Items its top-level items, Folder.CopyHere unpacks a zip's items into the folder,
// replacing what is there. The zip files are read with System.IO.Compression; entry
// names without the UTF-8 flag are in code page 932, as Windows writes them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Shell32
{
    [ProgId("Shell.Application")]
    public class Shell
    {
        /// <summary>The folder or zip file at vDir; null when there is none.</summary>
        public Folder NameSpace(object vDir)
        {
            string path = Convert.ToString(vDir);
            return Directory.Exists(path) || File.Exists(path) ? new Folder(path) : null;
        }
    }

    public class Folder
    {
        private readonly string path;

        internal Folder(string path)
        {
            this.path = path;
        }

        public FolderItems Items()
        {
            if (Directory.Exists(path))
                return new FolderItems(Directory.GetFileSystemEntries(path).Select(p => new FolderItem(p, null, null)));
            using (ZipArchive zip = FolderItem.OpenZip(path))
            {
                return new FolderItems(zip.Entries.Select(e => FolderItem.EntryName(e).Split('/')[0]).Where(n => n != "").Distinct()
                    .Select(n => new FolderItem(System.IO.Path.Combine(path, n), path, n)));
            }
        }

        /// <summary>Unpacks vItem (the FolderItems of a zip) into this folder. vOptions (the shell's
        /// dialog flags) asks nothing here: what is there is replaced.</summary>
        public void CopyHere(object vItem, object vOptions = null)
        {
            foreach (FolderItem item in (FolderItems)vItem) item.CopyTo(path);
        }
    }

    public class FolderItems : IEnumerable
    {
        private readonly List<FolderItem> items;

        internal FolderItems(IEnumerable<FolderItem> items)
        {
            this.items = items.ToList();
        }

        public int Count
        {
            get { return items.Count; }
        }

        public FolderItem Item(object index)
        {
            return items[Convert.ToInt32(index)];
        }

        public IEnumerator GetEnumerator()
        {
            return items.GetEnumerator();
        }
    }

    public class FolderItem
    {
        private readonly string zipPath, entry;

        /// <summary>An item at path: a file or folder, or (with zipPath) the entry or folder entry in that zip.</summary>
        internal FolderItem(string path, string zipPath, string entry)
        {
            Path = path;
            this.zipPath = zipPath;
            this.entry = entry;
        }

        public string Path { get; private set; }

        /// <summary>Unpacks this zip entry (or folder entry, with what it holds) into folder.</summary>
        internal void CopyTo(string folder)
        {
            using (ZipArchive zip = OpenZip(zipPath))
            {
                foreach (ZipArchiveEntry e in zip.Entries)
                {
                    string name = EntryName(e);
                    if (name != entry && !name.StartsWith(entry + "/")) continue;
                    string to = System.IO.Path.Combine(folder, name.Replace('/', System.IO.Path.DirectorySeparatorChar));
                    Directory.CreateDirectory(name.EndsWith("/") ? to : System.IO.Path.GetDirectoryName(to));
                    if (!name.EndsWith("/")) e.ExtractToFile(to, true);
                }
            }
        }

        internal static ZipArchive OpenZip(string path)
        {
            return ZipFile.Open(path, ZipArchiveMode.Read, Encoding.GetEncoding(932));
        }

        internal static string EntryName(ZipArchiveEntry e)
        {
            return e.FullName.Replace('\\', '/');
        }
    }
}
