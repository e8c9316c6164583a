using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text;
using MiroRo.Collections;
using static HIS.Tests.TestDaten;

namespace HIS.Tests.VelnoVan
{
    /// <summary>
    /// The data folder 019's jobs run in, laid out as data/: netz.mem with every folder in DBF/
    /// (relative) but N_SCHUH, the folder itself, where the programs run; the log folders the jobs
    /// write to, the working directory set to it and MiroRo's caches dropped before and after.
    /// </summary>
    public abstract class VelnoVanDaten : IDisposable
    {
        private readonly string m_strAlt = Environment.CurrentDirectory;
        protected readonly string m_strOrdner;
        protected readonly string m_strDbf;

        protected VelnoVanDaten()
        {
            m_strOrdner = Path.Combine(Path.GetTempPath(), "velnovan-" + Guid.NewGuid().ToString("N"));
            m_strDbf = Path.Combine(m_strOrdner, "DBF") + "/";
            Directory.CreateDirectory(m_strDbf);
            Directory.CreateDirectory(Path.Combine(m_strOrdner, "Debug", "DorraTor"));
            SchreibeMem(Path.Combine(m_strOrdner, "netz.mem"), new Dictionary<string, string> { { "N_DBF", "DBF/" }, { "N_USER", "DBF/" },
                { "N_SCHUH", "./" }, { "N_ARBPLATZ", "DBF/" }, { "N_BILDER", "DBF/" }, { "N_MEMO", "DBF/" } });
            Environment.CurrentDirectory = m_strOrdner;
            ServicePointManager.ServerCertificateValidationCallback = (s, cert, chain, err) => s is HttpWebRequest r && r.RequestUri.IsLoopback;
            AI_CollectionsBase.TerminateGlobalCollections();
            LeereEinstellungen();
        }

        /// <summary>
        /// AI_Einstellungen keeps the lengths and limits it read once (s_i..., process-wide, as in
        /// the original); a test before this one may have read them from another data folder.
        /// </summary>
        private static void LeereEinstellungen()
        {
            foreach (System.Reflection.FieldInfo f in typeof(global::MiroRo.Misc.AI_Einstellungen).GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static))
                if (f.Name.StartsWith("s_i") && f.FieldType == typeof(int))
                    f.SetValue(null, 0);
        }

        private readonly List<System.Diagnostics.Process> m_Server = new List<System.Diagnostics.Process>();

        /// <summary>
        /// Debian's vsftpd on a free port of 127.0.0.1 for anonymous users, root m_strOrdner/ftp,
        /// uploads into /upload (passive ports 25040-25049, which no other test uses).
        /// </summary>
        protected int StarteFtp()
        {
            int iPort = global::HIS.Tests.MiroRo.JobOrdner.FreierPort();
            string strRoot = Path.Combine(m_strOrdner, "ftp"), strLeer = Path.Combine(m_strOrdner, "leer");
            Directory.CreateDirectory(Path.Combine(strRoot, "upload"));
            Directory.CreateDirectory(strLeer);
            System.Diagnostics.Process.Start("chown", "ftp \"" + Path.Combine(strRoot, "upload") + "\"").WaitForExit();
            string strConf = Path.Combine(m_strOrdner, "vsftpd.conf");
            File.WriteAllText(strConf, string.Join("\n", "listen=YES", "listen_ipv6=NO", "listen_address=127.0.0.1", "listen_port=" + iPort,
                "background=NO", "anonymous_enable=YES", "local_enable=NO", "no_anon_password=YES", "anon_root=" + strRoot,
                "write_enable=YES", "anon_upload_enable=YES", "anon_mkdir_write_enable=YES", "anon_other_write_enable=YES",
                "anon_umask=022", "secure_chroot_dir=" + strLeer, "pasv_enable=YES", "pasv_address=127.0.0.1",
                "pasv_min_port=25040", "pasv_max_port=25049", "seccomp_sandbox=NO", "xferlog_enable=NO", "connect_from_port_20=NO", ""));
            System.Diagnostics.Process p = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("/usr/sbin/vsftpd", strConf)
                { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true });
            m_Server.Add(p);
            for (int i = 0; i < 100; i++)
            {
                try { using (new System.Net.Sockets.TcpClient("127.0.0.1", iPort)) return iPort; }
                catch (System.Net.Sockets.SocketException) { System.Threading.Thread.Sleep(100); }
            }
            throw new InvalidOperationException("vsftpd does not listen: " + p.StandardError.ReadToEnd());
        }

        public void Dispose()
        {
            foreach (System.Diagnostics.Process p in m_Server)
            {
                try { p.Kill(); p.WaitForExit(5000); } catch (InvalidOperationException) { }
                p.Dispose();
            }
            AI_CollectionsBase.TerminateGlobalCollections();
            LeereEinstellungen();
            Environment.CurrentDirectory = m_strAlt;
            // with rm: under MONO_IOMAP, Directory.Delete cannot remove the folders with backslashes in
            // their names the jobs make ("DEBUG\DorraTor", "XML\000\")
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("rm", "-rf \"" + m_strOrdner + "\"") { UseShellExecute = false }).WaitForExit();
        }

        /// <summary>
        /// Writes an INI file of sections and keys.
        /// </summary>
        protected static void Ini(string strDatei, Dictionary<string, Dictionary<string, string>> sektionen)
        {
            StringBuilder sb = new StringBuilder();
            foreach (KeyValuePair<string, Dictionary<string, string>> s in sektionen)
            {
                sb.Append("[").Append(s.Key).Append("]\r\n");
                foreach (KeyValuePair<string, string> kv in s.Value)
                    sb.Append(kv.Key).Append("=").Append(kv.Value).Append("\r\n");
            }
            File.WriteAllText(strDatei, sb.ToString(), Encoding.Default);
        }

        /// <summary>
        /// All lines the jobs logged (DorraTor logs and the user folder's protocol).
        /// </summary>
        protected string Protokoll()
        {
            StringBuilder sb = new StringBuilder();
            foreach (string f in Directory.GetFiles(m_strOrdner, "*", SearchOption.AllDirectories))
                if (f.EndsWith(".TXT", StringComparison.OrdinalIgnoreCase) || f.EndsWith(".txt"))
                    sb.Append(File.ReadAllText(f));
            return sb.ToString();
        }
    }
}
