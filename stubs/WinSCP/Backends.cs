// Stand-in for WinSCP's transfer engine (part of the WinSCP stand-in): FTP and FTPS over FluentFTP, SFTP over SSH.NET.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Security;
using System.Security.Authentication;
using System.Security.Cryptography;
using FluentFTP;
using Renci.SshNet;
using Renci.SshNet.Common;
using Renci.SshNet.Sftp;

namespace WinSCP
{
    /// <summary>What a session asks of a server; remote paths as the caller gives them.</summary>
    internal abstract class RemoteBackend : IDisposable
    {
        internal abstract void Connect();
        internal abstract void Disconnect();
        internal abstract string ScanFingerprint(string algorithm);
        internal abstract List<RemoteFileInfo> List(string directory);
        internal abstract RemoteFileInfo Stat(string path);
        internal abstract bool Exists(string path);
        internal abstract void Upload(string localPath, string remotePath, Action<long> progress);
        internal abstract void Download(string remotePath, string localPath, Action<long> progress);
        internal abstract void SetLastWriteTime(string remotePath, DateTime time);
        internal abstract DateTime LastWriteTime(string remotePath);
        internal abstract void SetPermissions(string remotePath, int mode);
        internal abstract void DeleteFile(string path);
        internal abstract void DeleteDirectory(string path);
        internal abstract void Rename(string sourcePath, string targetPath);
        internal abstract void CreateDirectory(string path);
        public abstract void Dispose();

        protected static bool IsDotEntry(string name)
        {
            return name == "." || name == "..";
        }

        /// <summary>The permission bits as the octal digits read as a decimal number (0755 as 755), the form both libraries take.</summary>
        protected static int OctalDigits(int mode)
        {
            return int.Parse(Convert.ToString(mode & 0xFFF, 8));
        }
    }

    /// <summary>Fingerprints of SSH host keys and TLS certificates.</summary>
    internal static class Fingerprint
    {
        internal static string Of(byte[] data, string algorithm)
        {
            switch ((algorithm ?? "").ToUpperInvariant())
            {
                case "SHA-256":
                    return Convert.ToBase64String(Hash(SHA256.Create(), data)).TrimEnd('=');
                case "SHA-1":
                    return Hex(Hash(SHA1.Create(), data));
                case "MD5":
                    return Hex(Hash(MD5.Create(), data));
                default:
                    throw new ArgumentException("Unknown fingerprint algorithm " + algorithm);
            }
        }

        /// <summary>
        /// True if the expected fingerprint (its last word, so a leading key type is skipped)
        /// is the SHA-256 (base64 or hex), SHA-1 or MD5 (hex, with or without ':') of the data.
        /// </summary>
        internal static bool Matches(string expected, byte[] data)
        {
            if (string.IsNullOrWhiteSpace(expected) || data == null) return false;
            string token = expected.Trim().Split(' ').Last();
            if (token.TrimEnd('=') == Of(data, "SHA-256")) return true;
            string hex = token.Replace(":", "").Replace("-", "").ToLowerInvariant();
            return hex == Hex(Hash(SHA256.Create(), data)).Replace(":", "")
                || hex == Of(data, "SHA-1").Replace(":", "")
                || hex == Of(data, "MD5").Replace(":", "");
        }

        private static byte[] Hash(HashAlgorithm algorithm, byte[] data)
        {
            using (algorithm)
            {
                return algorithm.ComputeHash(data);
            }
        }

        private static string Hex(byte[] bytes)
        {
            return string.Join(":", bytes.Select(b => b.ToString("x2")));
        }
    }

    internal sealed class FtpBackend : RemoteBackend
    {
        private readonly SessionOptions m_options;
        private readonly FtpClient m_client;
        private bool m_scanning;
        private byte[] m_certificate;

        internal FtpBackend(SessionOptions options)
        {
            m_options = options;
            m_client = new FtpClient(options.HostName, options.Port, options.UserName ?? "", options.Password ?? "");
            m_client.EncryptionMode = options.FtpSecure == FtpSecure.Implicit ? FtpEncryptionMode.Implicit
                : options.FtpSecure == FtpSecure.Explicit ? FtpEncryptionMode.Explicit
                : FtpEncryptionMode.None;
            m_client.DataConnectionType = options.FtpMode == FtpMode.Passive
                ? FtpDataConnectionType.AutoPassive
                : FtpDataConnectionType.AutoActive;
            if (options.TimeoutInMilliseconds > 0)
            {
                m_client.ConnectTimeout = options.TimeoutInMilliseconds;
                m_client.ReadTimeout = options.TimeoutInMilliseconds;
                m_client.DataConnectionConnectTimeout = options.TimeoutInMilliseconds;
                m_client.DataConnectionReadTimeout = options.TimeoutInMilliseconds;
            }
            // The protocols this framework knows; Mono's default (None) fails the TLS handshake.
            m_client.SslProtocols = SslProtocols.Tls | SslProtocols.Tls11 | SslProtocols.Tls12;
            m_client.UploadDataType = FtpDataType.Binary;
            m_client.DownloadDataType = FtpDataType.Binary;
            // Server times are taken as UTC and shown in local time, as the SFTP side does.
            m_client.TimeConversion = FtpDate.LocalTime;
            m_client.ValidateCertificate += OnValidateCertificate;
        }

        private void OnValidateCertificate(FtpClient control, FtpSslValidationEventArgs e)
        {
            // Copied here: the certificate object is emptied once a refused handshake ends.
            m_certificate = e.Certificate.GetRawCertData();
            e.Accept = !m_scanning && (e.PolicyErrors == SslPolicyErrors.None
                || m_options.GiveUpSecurityAndAcceptAnyTlsHostCertificate
                || Fingerprint.Matches(m_options.TlsHostCertificateFingerprint, m_certificate));
        }

        internal override void Connect()
        {
            m_client.Connect();
        }

        internal override void Disconnect()
        {
            if (m_client.IsConnected) m_client.Disconnect();
        }

        internal override string ScanFingerprint(string algorithm)
        {
            if (m_options.FtpSecure == FtpSecure.None) throw new InvalidOperationException("FTP without TLS has no certificate");
            m_scanning = true;
            try
            {
                m_client.Connect();
            }
            catch (Exception)
            {
                if (m_certificate == null) throw;
            }
            // In this stub, a certificate's SHA-256 comes back in base64. WinSCP gives TLS
            // certificate fingerprints as colon-separated hex for SHA-256 as well. Matches accepts
            // either form.
            return Fingerprint.Of(m_certificate, algorithm);
        }

        internal override List<RemoteFileInfo> List(string directory)
        {
            var list = new List<RemoteFileInfo>();
            foreach (FtpListItem item in m_client.GetListing(directory))
            {
                if (IsDotEntry(item.Name)) continue;
                list.Add(ToInfo(directory, item, item.Modified));
            }
            return list;
        }

        private static RemoteFileInfo ToInfo(string directory, FtpListItem item, DateTime lastWriteTime)
        {
            char type = item.Type == FtpFileSystemObjectType.Directory ? 'd'
                : item.Type == FtpFileSystemObjectType.Link ? 'l' : '-';
            FilePermissions permissions = FilePermissions.FromText(item.RawPermissions);
            if (permissions == null && item.Chmod > 0)
            {
                permissions = new FilePermissions(Convert.ToInt32(item.Chmod.ToString(), 8));
            }
            return new RemoteFileInfo(directory, item.Name, type, Math.Max(0, item.Size), lastWriteTime,
                permissions, item.RawOwner, item.RawGroup);
        }

        internal override RemoteFileInfo Stat(string path)
        {
            string trimmed = Session.TrimSlash(path), directory, name;
            Session.SplitRemote(trimmed, out directory, out name);
            if (!IsDotEntry(name) && name.Length > 0)
            {
                foreach (FtpListItem item in m_client.GetListing(directory))
                {
                    if (item.Name != name) continue;
                    bool file = item.Type == FtpFileSystemObjectType.File;
                    return ToInfo(directory, item, file ? ExactTime(trimmed) ?? item.Modified : item.Modified);
                }
            }
            if (m_client.DirectoryExists(trimmed))
            {
                return new RemoteFileInfo(directory, name, 'd', 0, DateTime.MinValue, null, null, null);
            }
            throw new FileNotFoundException("No such file or directory: " + path, path);
        }

        internal override bool Exists(string path)
        {
            if (path.EndsWith("/")) return m_client.DirectoryExists(path);
            return m_client.FileExists(path) || m_client.DirectoryExists(path);
        }

        internal override void Upload(string localPath, string remotePath, Action<long> progress)
        {
            FtpStatus status = m_client.UploadFile(localPath, remotePath, FtpRemoteExists.Overwrite, false, FtpVerify.None,
                p => progress(p.TransferredBytes));
            if (status != FtpStatus.Success) throw new IOException("Upload of " + localPath + " to " + remotePath + " failed");
        }

        internal override void Download(string remotePath, string localPath, Action<long> progress)
        {
            FtpStatus status = m_client.DownloadFile(localPath, remotePath, FtpLocalExists.Overwrite, FtpVerify.None,
                p => progress(p.TransferredBytes));
            if (status != FtpStatus.Success) throw new IOException("Download of " + remotePath + " to " + localPath + " failed");
        }

        /// <summary>Over MFMT, or the setting form of MDTM where the server lacks MFMT; a server with neither fails.</summary>
        internal override void SetLastWriteTime(string remotePath, DateTime time)
        {
            string command = m_client.HasFeature(FtpCapability.MFMT) ? "MFMT " : "MDTM ";
            FtpReply reply = m_client.Execute(command + time.ToUniversalTime().ToString("yyyyMMddHHmmss") + " " + remotePath);
            if (!reply.Success) throw new IOException("Cannot set the time of " + remotePath + ": " + reply.Message);
        }

        internal override DateTime LastWriteTime(string remotePath)
        {
            return ExactTime(remotePath) ?? Stat(remotePath).LastWriteTime;
        }

        /// <summary>A file's time to the second over MDTM, where the server has it; a listing may tell only the minute or the day.</summary>
        private DateTime? ExactTime(string remotePath)
        {
            if (!m_client.HasFeature(FtpCapability.MDTM)) return null;
            DateTime time = m_client.GetModifiedTime(remotePath);
            return time == DateTime.MinValue ? (DateTime?)null : time;
        }

        internal override void SetPermissions(string remotePath, int mode)
        {
            m_client.SetFilePermissions(remotePath, OctalDigits(mode));
        }

        internal override void DeleteFile(string path)
        {
            m_client.DeleteFile(path);
        }

        internal override void DeleteDirectory(string path)
        {
            m_client.DeleteDirectory(path);
        }

        internal override void Rename(string sourcePath, string targetPath)
        {
            m_client.Rename(sourcePath, targetPath);
        }

        internal override void CreateDirectory(string path)
        {
            m_client.CreateDirectory(path, false);
        }

        public override void Dispose()
        {
            m_client.Dispose();
        }
    }

    internal sealed class SftpBackend : RemoteBackend
    {
        private readonly SessionOptions m_options;
        private readonly SftpClient m_client;
        private bool m_scanning;
        private bool m_rejected;
        private byte[] m_hostKey;
        private string m_hostKeyName;

        internal SftpBackend(SessionOptions options)
        {
            m_options = options;
            string user = options.UserName ?? "";
            var methods = new List<AuthenticationMethod>();
            if (!string.IsNullOrEmpty(options.SshPrivateKeyPath))
            {
                methods.Add(new PrivateKeyAuthenticationMethod(user, new PrivateKeyFile(options.SshPrivateKeyPath)));
            }
            methods.Add(new PasswordAuthenticationMethod(user, options.Password ?? ""));
            var connection = new ConnectionInfo(options.HostName, options.Port, user, methods.ToArray());
            if (options.TimeoutInMilliseconds > 0)
            {
                connection.Timeout = TimeSpan.FromMilliseconds(options.TimeoutInMilliseconds);
            }
            m_client = new SftpClient(connection);
            if (options.TimeoutInMilliseconds > 0)
            {
                m_client.OperationTimeout = TimeSpan.FromMilliseconds(options.TimeoutInMilliseconds);
            }
            m_client.HostKeyReceived += OnHostKeyReceived;
        }

        private void OnHostKeyReceived(object sender, HostKeyEventArgs e)
        {
            m_hostKey = e.HostKey;
            m_hostKeyName = e.HostKeyName;
            e.CanTrust = !m_scanning && (m_options.SshHostKeyPolicy == SshHostKeyPolicy.GiveUpSecurityAndAcceptAny
                || Fingerprint.Matches(m_options.SshHostKeyFingerprint, e.HostKey));
            m_rejected = !e.CanTrust;
        }

        internal override void Connect()
        {
            try
            {
                m_client.Connect();
            }
            catch (Exception e) when (m_rejected && m_hostKey != null)
            {
                throw new AuthenticationException("The server's host key " + m_hostKeyName + " " + Fingerprint.Of(m_hostKey, "SHA-256")
                    + " does not match the expected fingerprint " + m_options.SshHostKeyFingerprint, e);
            }
        }

        internal override void Disconnect()
        {
            if (m_client.IsConnected) m_client.Disconnect();
        }

        internal override string ScanFingerprint(string algorithm)
        {
            m_scanning = true;
            try
            {
                m_client.Connect();
            }
            catch (Exception)
            {
                if (m_hostKey == null) throw;
            }
            // The result holds only the key type and the hash. WinSCP's Session.ScanFingerprint
            // also puts the key size in bits between them, as in ssh-rsa 2048 followed by the
            // hash. Matches still accepts that form, since it compares only the last word.
            return m_hostKeyName + " " + Fingerprint.Of(m_hostKey, algorithm);
        }

        internal override List<RemoteFileInfo> List(string directory)
        {
            var list = new List<RemoteFileInfo>();
            foreach (SftpFile file in m_client.ListDirectory(directory))
            {
                if (IsDotEntry(file.Name)) continue;
                list.Add(ToInfo(directory, file.Name, file.Attributes));
            }
            return list;
        }

        /// <summary>SSH.NET tells no suid, sgid or sticky bit, so those read as unset.</summary>
        private static RemoteFileInfo ToInfo(string directory, string name, SftpFileAttributes a)
        {
            int mode = (a.OwnerCanRead ? 0x100 : 0) | (a.OwnerCanWrite ? 0x80 : 0) | (a.OwnerCanExecute ? 0x40 : 0)
                     | (a.GroupCanRead ? 0x20 : 0) | (a.GroupCanWrite ? 0x10 : 0) | (a.GroupCanExecute ? 0x8 : 0)
                     | (a.OthersCanRead ? 0x4 : 0) | (a.OthersCanWrite ? 0x2 : 0) | (a.OthersCanExecute ? 0x1 : 0);
            char type = a.IsDirectory ? 'd' : a.IsSymbolicLink ? 'l' : '-';
            return new RemoteFileInfo(directory, name, type, a.Size, a.LastWriteTime, new FilePermissions(mode),
                a.UserId.ToString(), a.GroupId.ToString());
        }

        internal override RemoteFileInfo Stat(string path)
        {
            string trimmed = Session.TrimSlash(path), directory, name;
            Session.SplitRemote(trimmed, out directory, out name);
            return ToInfo(directory, name, m_client.GetAttributes(trimmed));
        }

        internal override bool Exists(string path)
        {
            string trimmed = Session.TrimSlash(path);
            if (!m_client.Exists(trimmed)) return false;
            return !path.EndsWith("/") || m_client.GetAttributes(trimmed).IsDirectory;
        }

        internal override void Upload(string localPath, string remotePath, Action<long> progress)
        {
            using (FileStream source = File.OpenRead(localPath))
            using (SftpFileStream target = m_client.Create(remotePath))
            {
                Copy(source, target, progress);
            }
        }

        internal override void Download(string remotePath, string localPath, Action<long> progress)
        {
            using (SftpFileStream source = m_client.OpenRead(remotePath))
            using (FileStream target = File.Create(localPath))
            {
                Copy(source, target, progress);
            }
        }

        /// <summary>Copies in this thread, so the progress handler runs here and may stop the copy.</summary>
        private static void Copy(Stream source, Stream target, Action<long> progress)
        {
            var buffer = new byte[64 * 1024];
            long done = 0;
            int n;
            while ((n = source.Read(buffer, 0, buffer.Length)) > 0)
            {
                target.Write(buffer, 0, n);
                done += n;
                progress(done);
            }
        }

        internal override void SetLastWriteTime(string remotePath, DateTime time)
        {
            SftpFileAttributes attributes = m_client.GetAttributes(remotePath);
            attributes.LastWriteTime = time;
            m_client.SetAttributes(remotePath, attributes);
        }

        internal override DateTime LastWriteTime(string remotePath)
        {
            return m_client.GetAttributes(remotePath).LastWriteTime;
        }

        internal override void SetPermissions(string remotePath, int mode)
        {
            m_client.ChangePermissions(remotePath, (short)OctalDigits(mode));
        }

        internal override void DeleteFile(string path)
        {
            m_client.DeleteFile(path);
        }

        internal override void DeleteDirectory(string path)
        {
            string trimmed = Session.TrimSlash(path);
            foreach (SftpFile file in m_client.ListDirectory(trimmed))
            {
                if (IsDotEntry(file.Name)) continue;
                string child = Session.CombineRemote(trimmed, file.Name);
                if (file.IsDirectory) DeleteDirectory(child);
                else m_client.DeleteFile(child);
            }
            m_client.DeleteDirectory(trimmed);
        }

        /// <summary>Replaces an existing target, as FTP's rename does.</summary>
        internal override void Rename(string sourcePath, string targetPath)
        {
            try
            {
                m_client.RenameFile(sourcePath, targetPath, true);
            }
            catch (NotSupportedException)
            {
                if (m_client.Exists(targetPath)) m_client.DeleteFile(targetPath);
                m_client.RenameFile(sourcePath, targetPath);
            }
        }

        internal override void CreateDirectory(string path)
        {
            m_client.CreateDirectory(path);
        }

        public override void Dispose()
        {
            m_client.Dispose();
        }
    }
}
