// Stand-in for WinSCP's session settings (SessionOptions, TransferOptions and their enums), as AI_FTP (011) sets them.
using System.Collections.Generic;

namespace WinSCP
{
    public enum Protocol
    {
        Sftp,
        Ftp
    }

    public enum FtpSecure
    {
        None,
        Implicit,
        Explicit
    }

    public enum FtpMode
    {
        Passive,
        Active
    }

    public enum SshHostKeyPolicy
    {
        Check,
        GiveUpSecurityAndAcceptAny
    }

    public enum TransferMode
    {
        Binary
    }

    [System.Flags]
    public enum EnumerationOptions
    {
        None = 0,
        AllDirectories = 1,
        MatchDirectories = 2
    }

    /// <summary>
    /// Where and how a session connects. A port of 0 means the protocol's standard port (22, 990
    /// for implicit FTPS, else 21); a timeout of 0 keeps the library's own.
    /// </summary>
    public sealed class SessionOptions
    {
        internal readonly Dictionary<string, string> RawSettings = new Dictionary<string, string>();

        public Protocol Protocol { get; set; }
        public string HostName { get; set; }
        public int PortNumber { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public int TimeoutInMilliseconds { get; set; }
        public FtpMode FtpMode { get; set; }
        public FtpSecure FtpSecure { get; set; }

        /// <summary>SFTP: the host key's fingerprint, optionally after its key type ("ssh-ed25519 ...").</summary>
        public string SshHostKeyFingerprint { get; set; }
        public SshHostKeyPolicy SshHostKeyPolicy { get; set; }
        public string SshPrivateKeyPath { get; set; }

        /// <summary>FTPS: the fingerprint (SHA-1 or SHA-256, hex) of a certificate to accept even though it does not validate.</summary>
        public string TlsHostCertificateFingerprint { get; set; }
        public bool GiveUpSecurityAndAcceptAnyTlsHostCertificate { get; set; }

        /// <summary>Keeps a setting by name. None of them changes what the transfer libraries do here.</summary>
        public void AddRawSettings(string setting, string value)
        {
            RawSettings[setting] = value;
        }

        internal int Port
        {
            get
            {
                if (PortNumber > 0) return PortNumber;
                if (Protocol == Protocol.Sftp) return 22;
                return FtpSecure == FtpSecure.Implicit ? 990 : 21;
            }
        }
    }

    public sealed class TransferOptions
    {
        public TransferMode TransferMode { get; set; }
        public bool PreserveTimestamp { get; set; }

        /// <summary>Permissions to give each uploaded file; null leaves them to the server.</summary>
        public FilePermissions FilePermissions { get; set; }
    }
}
