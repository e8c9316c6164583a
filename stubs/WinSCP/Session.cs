// Stand-in for WinSCP's Session (WinSCP .NET assembly): the calls AI_FTP (011) makes, run in this process over FluentFTP (FTP, FTPS) and SSH.NET (SFTP).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;

namespace WinSCP
{
    /// <summary>
    /// One connection to an FTP, FTPS or SFTP server. Remote paths are taken as the server takes
    /// them (relative to the login folder unless they start with "/"); a path whose last part holds
    /// '*' or '?' names the files of its folder that match (case-insensitive). Local paths may use
    /// backslashes.
    /// </summary>
    public sealed class Session : IDisposable
    {
        private RemoteBackend m_backend;

        /// <summary>
        /// The path of the WinSCP program the original starts for each session. Kept only: the
        /// transfers run in this process, and no program is started.
        /// </summary>
        public string ExecutablePath { get; set; }

        public bool Opened { get { return m_backend != null; } }

        public event EventHandler<FileTransferProgressEventArgs> FileTransferProgress;

        public void Open(SessionOptions sessionOptions)
        {
            if (Opened) throw new InvalidOperationException("Session is already opened");
            RemoteBackend backend = sessionOptions.Protocol == Protocol.Sftp
                ? (RemoteBackend)new SftpBackend(sessionOptions)
                : new FtpBackend(sessionOptions);
            try
            {
                backend.Connect();
            }
            catch
            {
                backend.Dispose();
                throw;
            }
            m_backend = backend;
        }

        /// <summary>
        /// Connects only far enough to see the server's key (SFTP) or certificate (FTPS) and
        /// returns its fingerprint: for "SHA-256" base64 without padding, for "SHA-1" and "MD5"
        /// hex bytes joined by ':'; an SSH fingerprint comes after the key type and a space.
        /// </summary>
        public string ScanFingerprint(SessionOptions sessionOptions, string algorithm)
        {
            RemoteBackend backend = sessionOptions.Protocol == Protocol.Sftp
                ? (RemoteBackend)new SftpBackend(sessionOptions)
                : new FtpBackend(sessionOptions);
            using (backend)
            {
                return backend.ScanFingerprint(algorithm);
            }
        }

        public void Close()
        {
            if (m_backend != null)
            {
                try
                {
                    m_backend.Disconnect();
                }
                finally
                {
                    m_backend.Dispose();
                    m_backend = null;
                }
            }
        }

        public void Dispose()
        {
            Close();
        }

        /// <summary>
        /// Uploads the local file (or the files matching its name) to remotePath: a file name, or a
        /// folder ending with '/' or a mask, where the files keep their names.
        /// </summary>
        public TransferOperationResult PutFiles(string localPath, string remotePath, bool remove = false, TransferOptions options = null)
        {
            RemoteBackend backend = Backend;
            options = options ?? new TransferOptions();
            var result = new TransferOperationResult();
            localPath = LocalPath(localPath);
            string localDir = Path.GetDirectoryName(localPath);
            string localName = Path.GetFileName(localPath);
            string[] sources = IsMask(localName)
                ? Directory.GetFiles(string.IsNullOrEmpty(localDir) ? "." : localDir, localName)
                : new[] { localPath };
            Array.Sort(sources, StringComparer.Ordinal);

            for (int i = 0; i < sources.Length; i++)
            {
                string source = sources[i];
                string target = TargetPath(remotePath, Path.GetFileName(source));
                try
                {
                    var progress = new ProgressReporter(this, source, Path.GetDirectoryName(source), i, sources.Length, new FileInfo(source).Length);
                    backend.Upload(source, target, progress.Report);
                    if (options.PreserveTimestamp) backend.SetLastWriteTime(target, File.GetLastWriteTime(source));
                    if (options.FilePermissions != null) backend.SetPermissions(target, options.FilePermissions.Numeric);
                    result.Transfers.Add(new TransferEventArgs(source));
                    if (remove) File.Delete(source);
                }
                catch (Exception e)
                {
                    result.Failures.Add(e);
                    if (IsCancel(e)) break;
                }
            }
            return result;
        }

        /// <summary>
        /// Downloads the remote file (or the files matching its name) to localPath: a file name, or
        /// an existing folder, a path ending with a separator or a mask, where the files keep
        /// their names.
        /// </summary>
        public TransferOperationResult GetFiles(string remotePath, string localPath, bool remove = false, TransferOptions options = null)
        {
            RemoteBackend backend = Backend;
            options = options ?? new TransferOptions();
            var result = new TransferOperationResult();
            string remoteDir, remoteName;
            SplitRemote(remotePath, out remoteDir, out remoteName);

            var sources = new List<RemoteFileInfo>();
            try
            {
                if (IsMask(remoteName))
                {
                    Regex mask = MaskRegex(remoteName);
                    foreach (RemoteFileInfo f in backend.List(remoteDir))
                    {
                        if (!f.IsDirectory && mask.IsMatch(f.Name)) sources.Add(f);
                    }
                }
                else
                {
                    sources.Add(backend.Stat(remotePath));
                }
            }
            catch (Exception e)
            {
                result.Failures.Add(e);
                return result;
            }

            localPath = LocalPath(localPath);
            bool toFolder = Directory.Exists(localPath) || localPath.EndsWith(Path.DirectorySeparatorChar.ToString())
                || IsMask(Path.GetFileName(localPath));
            for (int i = 0; i < sources.Count; i++)
            {
                RemoteFileInfo source = sources[i];
                string target = toFolder
                    ? Path.Combine(Directory.Exists(localPath) ? localPath : Path.GetDirectoryName(localPath), source.Name)
                    : localPath;
                try
                {
                    var progress = new ProgressReporter(this, source.FullName, remoteDir, i, sources.Count, source.Length);
                    backend.Download(source.FullName, target, progress.Report);
                    if (options.PreserveTimestamp) File.SetLastWriteTime(target, backend.LastWriteTime(source.FullName));
                    result.Transfers.Add(new TransferEventArgs(source.FullName));
                    if (remove) backend.DeleteFile(source.FullName);
                }
                catch (Exception e)
                {
                    result.Failures.Add(e);
                    if (IsCancel(e)) break;
                }
            }
            return result;
        }

        /// <summary>Removes the file or folder (with its contents), or the files matching the name's mask.</summary>
        public RemovalOperationResult RemoveFiles(string path)
        {
            RemoteBackend backend = Backend;
            var result = new RemovalOperationResult();
            string dir, name;
            SplitRemote(path, out dir, out name);
            try
            {
                if (IsMask(name))
                {
                    Regex mask = MaskRegex(name);
                    foreach (RemoteFileInfo f in backend.List(dir))
                    {
                        if (f.IsDirectory || !mask.IsMatch(f.Name)) continue;
                        try
                        {
                            backend.DeleteFile(f.FullName);
                        }
                        catch (Exception e)
                        {
                            result.Failures.Add(e);
                        }
                    }
                }
                else if (backend.Stat(path).IsDirectory)
                {
                    backend.DeleteDirectory(path);
                }
                else
                {
                    backend.DeleteFile(path);
                }
            }
            catch (Exception e)
            {
                result.Failures.Add(e);
            }
            return result;
        }

        public void MoveFile(string sourcePath, string targetPath)
        {
            string dir, name;
            SplitRemote(sourcePath, out dir, out name);
            Backend.Rename(sourcePath, TargetPath(targetPath, name));
        }

        public RemoteDirectoryInfo ListDirectory(string path)
        {
            return new RemoteDirectoryInfo(Backend.List(path));
        }

        /// <summary>
        /// The files of the folder whose names match the mask (null: all); with MatchDirectories
        /// also the matching folders, with AllDirectories through all subfolders.
        /// </summary>
        public IEnumerable<RemoteFileInfo> EnumerateRemoteFiles(string path, string mask, EnumerationOptions options)
        {
            RemoteBackend backend = Backend;
            Regex regex = MaskRegex(string.IsNullOrEmpty(mask) ? "*" : mask);
            return Enumerate(backend, path, regex, options);
        }

        private static IEnumerable<RemoteFileInfo> Enumerate(RemoteBackend backend, string path, Regex mask, EnumerationOptions options)
        {
            foreach (RemoteFileInfo f in backend.List(path))
            {
                if (f.IsDirectory)
                {
                    if ((options & EnumerationOptions.MatchDirectories) != 0 && mask.IsMatch(f.Name)) yield return f;
                    if ((options & EnumerationOptions.AllDirectories) != 0)
                    {
                        foreach (RemoteFileInfo g in Enumerate(backend, f.FullName, mask, options)) yield return g;
                    }
                }
                else if (mask.IsMatch(f.Name))
                {
                    yield return f;
                }
            }
        }

        public RemoteFileInfo GetFileInfo(string path)
        {
            return Backend.Stat(path);
        }

        /// <summary>True if the file or folder exists; a path ending with '/' asks for a folder.</summary>
        public bool FileExists(string path)
        {
            return Backend.Exists(path);
        }

        public void CreateDirectory(string path)
        {
            Backend.CreateDirectory(TrimSlash(path));
        }

        private RemoteBackend Backend
        {
            get
            {
                if (m_backend == null) throw new InvalidOperationException("Session is not opened");
                return m_backend;
            }
        }

        #region paths and masks
        internal static string CombineRemote(string directory, string name)
        {
            if (string.IsNullOrEmpty(directory)) return name;
            return directory.EndsWith("/") ? directory + name : directory + "/" + name;
        }

        internal static string TrimSlash(string path)
        {
            return path.Length > 1 && path.EndsWith("/") ? path.TrimEnd('/') : path;
        }

        internal static void SplitRemote(string path, out string directory, out string name)
        {
            path = TrimSlash(path);
            int i = path.LastIndexOf('/');
            directory = i < 0 ? "." : path.Substring(0, i + 1);
            name = path.Substring(i + 1);
        }

        /// <summary>The remote target of a file: the target itself, or the file's name in the target's folder where the target ends with '/' or is a mask.</summary>
        private static string TargetPath(string target, string sourceName)
        {
            int i = target.LastIndexOf('/');
            string last = target.Substring(i + 1);
            if (last.Length == 0) return target + sourceName;
            if (IsMask(last)) return target.Substring(0, i + 1) + sourceName;
            return target;
        }

        private static string LocalPath(string path)
        {
            return Path.DirectorySeparatorChar == '/' ? path.Replace('\\', '/') : path;
        }

        private static bool IsCancel(Exception e)
        {
            for (; e != null; e = e.InnerException)
            {
                if (e is OperationCanceledException) return true;
            }
            return false;
        }

        private static bool IsMask(string name)
        {
            return name.IndexOf('*') >= 0 || name.IndexOf('?') >= 0;
        }

        /// <summary>'*' any run of letters, '?' one letter; "*.*" also takes names without a dot.</summary>
        private static Regex MaskRegex(string mask)
        {
            if (mask == "*.*") mask = "*";
            string pattern = "^" + Regex.Escape(mask).Replace("\\*", ".*").Replace("\\?", ".") + "$";
            return new Regex(pattern, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }
        #endregion

        /// <summary>Turns the byte counts of one file's transfer into FileTransferProgress events.</summary>
        internal sealed class ProgressReporter
        {
            private readonly Session m_session;
            private readonly string m_file, m_directory;
            private readonly int m_index, m_count;
            private readonly long m_length;
            private readonly Stopwatch m_watch = Stopwatch.StartNew();

            internal ProgressReporter(Session session, string file, string directory, int index, int count, long length)
            {
                m_session = session;
                m_file = file;
                m_directory = directory;
                m_index = index;
                m_count = count;
                m_length = length;
            }

            internal void Report(long bytesDone)
            {
                EventHandler<FileTransferProgressEventArgs> handler = m_session.FileTransferProgress;
                if (handler == null) return;
                double fileProgress = m_length > 0 ? Math.Min(1.0, (double)bytesDone / m_length) : 1.0;
                double seconds = m_watch.Elapsed.TotalSeconds;
                int cps = seconds > 0 ? (int)Math.Min(int.MaxValue, bytesDone / seconds) : 0;
                var e = new FileTransferProgressEventArgs(m_file, m_directory, (m_index + fileProgress) / m_count, fileProgress, cps);
                handler(m_session, e);
                if (e.Cancel) throw new OperationCanceledException("Transfer cancelled: " + m_file);
            }
        }
    }
}
