// Stand-in for WinSCP's remote file descriptions (RemoteFileInfo, FilePermissions, RemoteDirectoryInfo), as AI_FTP (011) reads them.
using System;
using System.Collections;
using System.Collections.Generic;

namespace WinSCP
{
    public sealed class RemoteFileInfo
    {
        internal RemoteFileInfo(string directory, string name, char fileType, long length, DateTime lastWriteTime,
            FilePermissions permissions, string owner, string group)
        {
            Name = name;
            FullName = Session.CombineRemote(directory, name);
            FileType = fileType;
            Length = length;
            LastWriteTime = lastWriteTime;
            FilePermissions = permissions;
            Owner = owner;
            Group = group;
        }

        public string Name { get; private set; }
        public string FullName { get; private set; }

        /// <summary>'-' file, 'd' directory, 'l' symbolic link, as the first letter of a Unix listing.</summary>
        public char FileType { get; private set; }
        public bool IsDirectory { get { return FileType == 'd'; } }
        public bool IsThisDirectory { get { return IsDirectory && Name == "."; } }
        public bool IsParentDirectory { get { return IsDirectory && Name == ".."; } }
        public long Length { get; private set; }
        public int Length32 { get { return checked((int)Length); } }
        public DateTime LastWriteTime { get; private set; }

        /// <summary>Null where the server tells no permissions.</summary>
        public FilePermissions FilePermissions { get; private set; }
        public string Owner { get; private set; }
        public string Group { get; private set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>Unix permission bits (suid, sgid, sticky and rwx for user, group, others).</summary>
    public sealed class FilePermissions
    {
        /// <summary>
        /// This stub makes FilePermissions only through an internal constructor and gives read-only
        /// properties. WinSCP's FilePermissions has a public constructor, and its Numeric, Octal,
        /// Text and per-bit properties can also be set.
        /// </summary>
        internal FilePermissions(int numeric)
        {
            Numeric = numeric & 0xFFF;
        }

        public int Numeric { get; private set; }

        /// <summary>Three octal digits, four where suid, sgid or sticky is set.</summary>
        public string Octal
        {
            get { return Convert.ToString(Numeric, 8).PadLeft((Numeric & 0xE00) != 0 ? 4 : 3, '0'); }
        }

        public bool UserRead { get { return Bit(0x100); } }
        public bool UserWrite { get { return Bit(0x80); } }
        public bool UserExecute { get { return Bit(0x40); } }
        public bool GroupRead { get { return Bit(0x20); } }
        public bool GroupWrite { get { return Bit(0x10); } }
        public bool GroupExecute { get { return Bit(0x8); } }
        public bool OtherRead { get { return Bit(0x4); } }
        public bool OtherWrite { get { return Bit(0x2); } }
        public bool OtherExecute { get { return Bit(0x1); } }
        public bool SetUid { get { return Bit(0x800); } }
        public bool SetGid { get { return Bit(0x400); } }
        public bool Sticky { get { return Bit(0x200); } }

        /// <summary>The nine letters of a Unix listing, such as "rwxr-x---" (s/S, t/T for the special bits).</summary>
        public string Text
        {
            get
            {
                return Triple(UserRead, UserWrite, UserExecute, SetUid, 's')
                     + Triple(GroupRead, GroupWrite, GroupExecute, SetGid, 's')
                     + Triple(OtherRead, OtherWrite, OtherExecute, Sticky, 't');
            }
        }

        public override string ToString()
        {
            return Text;
        }

        private bool Bit(int mask)
        {
            return (Numeric & mask) != 0;
        }

        private static string Triple(bool r, bool w, bool x, bool special, char specialLetter)
        {
            char exec = special ? (x ? specialLetter : char.ToUpperInvariant(specialLetter)) : (x ? 'x' : '-');
            return (r ? "r" : "-") + (w ? "w" : "-") + exec;
        }

        /// <summary>Reads "rwxr-xr-x" (optionally after the type letter, as in "drwxr-xr-x"); null if it is no such text.</summary>
        internal static FilePermissions FromText(string text)
        {
            if (text == null) return null;
            if (text.Length == 10) text = text.Substring(1);
            if (text.Length != 9) return null;
            int n = 0;
            for (int i = 0; i < 9; i++)
            {
                char c = text[i];
                int bit = 1 << (8 - i);
                if (c == '-') continue;
                if ((i % 3 == 0 && c == 'r') || (i % 3 == 1 && c == 'w') || (i % 3 == 2 && c == 'x')) { n |= bit; continue; }
                if (i % 3 == 2 && (c == 's' || c == 'S' || c == 't' || c == 'T'))
                {
                    if (char.IsLower(c)) n |= bit;
                    n |= i == 2 ? 0x800 : i == 5 ? 0x400 : 0x200;
                    continue;
                }
                return null;
            }
            return new FilePermissions(n);
        }
    }

    public sealed class RemoteDirectoryInfo
    {
        internal RemoteDirectoryInfo(IList<RemoteFileInfo> files)
        {
            Files = new RemoteFileInfoCollection(files);
        }

        public RemoteFileInfoCollection Files { get; private set; }
    }

    /// <summary>
    /// This stub's collection offers only enumeration. WinSCP's RemoteFileInfoCollection also gives
    /// a Count and an indexer.
    /// </summary>
    public sealed class RemoteFileInfoCollection : IEnumerable<RemoteFileInfo>
    {
        private readonly IList<RemoteFileInfo> m_files;

        internal RemoteFileInfoCollection(IList<RemoteFileInfo> files)
        {
            m_files = files;
        }

        public IEnumerator<RemoteFileInfo> GetEnumerator()
        {
            return m_files.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
