using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using MiroRo;
using Xunit;

namespace HIS.Tests.MiroRo
{
	/// <summary>
	/// AI_FTP over the WinSCP stand-in against Debian's vsftpd (anonymous, uploads into
	/// /upload) and OpenSSH's sshd (key login of the user the tests run as), both started here on
	/// 127.0.0.1 and stopped by their process.
	/// </summary>
	[Collection("Arbeitsverzeichnis")]
	public class FTPTests : JobOrdner
	{
		/// <summary>
		/// Every process Starte launched, killed in Dispose.
		/// </summary>
		private readonly List<Process> m_Server = new List<Process>();

		public FTPTests()
		{
			// Turns error messages off, so failures show up only through return values and
			// getExceptionMsg.
			AI_FTP.setShowErrorMsg(false);
		}

		public override void Dispose()
		{
			foreach (Process p in m_Server)
			{
				// Kill throws InvalidOperationException when the process has already exited. It is
				// caught so the remaining servers are still stopped, and the wait is limited to
				// five seconds.
				try { p.Kill(); p.WaitForExit(5000); } catch (InvalidOperationException) { }
				p.Dispose();
			}
			base.Dispose();
		}

		private string Datei(string strName, string strInhalt)
		{
			string strDatei = Path.Combine(m_strOrdner, strName);
			File.WriteAllText(strDatei, strInhalt);
			return strDatei;
		}

		private void Starte(string strProgramm, string strArgumente, int iPort)
		{
			// Standard error is redirected so its text can go into the failure message if the port
			// never opens.
			Process p = Process.Start(new ProcessStartInfo(strProgramm, strArgumente) { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true });
			m_Server.Add(p);
			// Up to 100 attempts 100 ms apart, about ten seconds, before the server counts as not
			// listening.
			for (int i = 0; i < 100; i++)
			{
				try { using (new System.Net.Sockets.TcpClient("127.0.0.1", iPort)) return; }
				catch (System.Net.Sockets.SocketException) { Thread.Sleep(100); }
			}
			throw new InvalidOperationException(strProgramm + " does not listen: " + p.StandardError.ReadToEnd());
		}

		/// <summary>
		/// vsftpd for anonymous users only; the FTP root belongs to root, its upload folder to ftp.
		/// </summary>
		private int StarteFtp()
		{
			int iPort = FreierPort();
			string strRoot = Path.Combine(m_strOrdner, "ftp"), strLeer = Path.Combine(m_strOrdner, "leer");
			Directory.CreateDirectory(Path.Combine(strRoot, "upload"));
			Directory.CreateDirectory(strLeer);
			// Hands the upload folder to the ftp user so anonymous uploads can be written there,
			// while the FTP root keeps its owner.
			Process.Start("chown", "ftp \"" + Path.Combine(strRoot, "upload") + "\"").WaitForExit();
			string strConf = Path.Combine(m_strOrdner, "vsftpd.conf");
			File.WriteAllText(strConf, string.Join("\n", "listen=YES", "listen_ipv6=NO", "listen_address=127.0.0.1", "listen_port=" + iPort,
				"background=NO", "anonymous_enable=YES", "local_enable=NO", "no_anon_password=YES", "anon_root=" + strRoot,
				"write_enable=YES", "anon_upload_enable=YES", "anon_mkdir_write_enable=YES", "anon_other_write_enable=YES",
				"anon_umask=022", "secure_chroot_dir=" + strLeer, "pasv_enable=YES", "pasv_address=127.0.0.1",
				"pasv_min_port=25030", "pasv_max_port=25039", "seccomp_sandbox=NO", "xferlog_enable=NO",
				"connect_from_port_20=NO", "") );
			Starte("/usr/sbin/vsftpd", strConf, iPort);
			return iPort;
		}

		/// <summary>
		/// sshd with its own host key, taking the test's key for the user the tests run as; SFTP
		/// starts in the folder sftp (AI_FTP names remote folders relative to the start folder).
		/// </summary>
		private int StarteSftp(out string strSchluessel)
		{
			int iPort = FreierPort();
			string d = Path.Combine(m_strOrdner, "ssh");
			Directory.CreateDirectory(d);
			// sshd will not start without this directory.
			Directory.CreateDirectory("/run/sshd");
			strSchluessel = Path.Combine(d, "benutzer");
			// The host key and the user key have empty passphrases. The user key is written in PEM
			// format, and its path is what AI_FTP receives.
			Process.Start("ssh-keygen", "-q -t rsa -b 2048 -N \"\" -f \"" + Path.Combine(d, "host") + "\"").WaitForExit();
			Process.Start("ssh-keygen", "-q -t rsa -b 2048 -m PEM -N \"\" -f \"" + strSchluessel + "\"").WaitForExit();
			string strConf = Path.Combine(d, "sshd_config");
			// AuthorizedKeysFile names the test's public key directly, and StrictModes no keeps
			// sshd from rejecting it for the test folder's permissions.
			File.WriteAllText(strConf, string.Join("\n", "ListenAddress 127.0.0.1", "Port " + iPort, "HostKey " + Path.Combine(d, "host"),
				"PidFile " + Path.Combine(d, "sshd.pid"), "AuthorizedKeysFile " + strSchluessel + ".pub", "StrictModes no",
				"PasswordAuthentication no", "PermitRootLogin prohibit-password", "UsePAM no", "Subsystem sftp internal-sftp -d " + Path.Combine(m_strOrdner, "sftp"), ""));
			// -D keeps sshd in the foreground so Kill reaches it, and -e sends its log to standard
			// error, which Starte puts into its exception.
			Starte("/usr/sbin/sshd", "-D -e -f \"" + strConf + "\"", iPort);
			return iPort;
		}

		[Fact]
		public void FtpLaedtHochUndListetDenOrdner()
		{
			int iPort = StarteFtp();
			string strQuelle = Datei("bericht.txt", "Umsatz 001");

			// Anonymous login with his@ as password. /upload/ is resolved under anon_root, so the
			// file lands in ftp/upload.
			Assert.True(AI_FTP.upload(strQuelle, "bericht.txt", "127.0.0.1", "anonymous", "his@", "/upload/", false, iPort, true), AI_FTP.getExceptionMsg());

			List<string> liste;
			Assert.True(AI_FTP.getRemoteFiles(out liste, "127.0.0.1", "anonymous", "his@", "/upload/", iPort, true), AI_FTP.getExceptionMsg());
			// The listing holds bare file names, without paths.
			Assert.Equal(new[] { "bericht.txt" }, liste);
			Assert.Equal("Umsatz 001", File.ReadAllText(Path.Combine(m_strOrdner, "ftp", "upload", "bericht.txt")));
		}

		[Fact]
		public void SftpNimmtDenFingerabdruckLaedtHochUndListetDenOrdner()
		{
			string strSchluessel;
			int iPort = StarteSftp(out strSchluessel);
			string strZiel = Path.Combine(m_strOrdner, "sftp", "eingang");
			Directory.CreateDirectory(strZiel);
			string strQuelle = Datei("bestand.csv", "4711;3");

			// Both start empty. TestConnection writes the server's host fingerprint and sets
			// bGeaendert because that fingerprint differs from the empty one passed in.
			string strFingerabdruck = "";
			bool bGeaendert = false;
			Assert.True(AI_FTP.TestConnection("127.0.0.1", Environment.UserName, "", iPort, false, AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, ref strFingerabdruck, ref bGeaendert, 0, strSchluessel), AI_FTP.getExceptionMsg());
			Assert.True(bGeaendert);
			Process keygen = Process.Start(new ProcessStartInfo("ssh-keygen", "-l -f \"" + Path.Combine(m_strOrdner, "ssh", "host.pub") + "\"") { UseShellExecute = false, RedirectStandardOutput = true });
			// ssh-keygen -l prints bits, fingerprint and comment. The second field is SHA256:
			// followed by base64, and AI_FTP's fingerprint must end with a space and that base64
			// part.
			string strErwartet = keygen.StandardOutput.ReadToEnd().Split(' ')[1];
			Assert.EndsWith(" " + strErwartet.Substring("SHA256:".Length), strFingerabdruck);

			// The fingerprint from the connection test is passed back in. /eingang/ is relative to
			// the SFTP start folder, so the file lands in sftp/eingang.
			Assert.True(AI_FTP.upload(strQuelle, "bestand.csv", "127.0.0.1", Environment.UserName, "", "/eingang/", false, iPort, false, AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, 0, strFingerabdruck, false, strSchluessel), AI_FTP.getExceptionMsg());

			List<string> liste;
			Assert.True(AI_FTP.getRemoteFiles(out liste, "127.0.0.1", Environment.UserName, "", "/eingang/", iPort, false, AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, 0, strFingerabdruck, "*.csv", false, strSchluessel), AI_FTP.getExceptionMsg());
			Assert.Equal(new[] { "bestand.csv" }, liste);
			Assert.Equal("4711;3", File.ReadAllText(Path.Combine(strZiel, "bestand.csv")));
		}

		[Fact]
		public void SftpMitSchluesselPrueftUndBenenntDenUploadUmUndLoeschtDieQuelle()
		{
			string strSchluessel;
			int iPort = StarteSftp(out strSchluessel);
			string strZiel = Path.Combine(m_strOrdner, "sftp", "eingang");
			Directory.CreateDirectory(strZiel);
			string strQuelle = Datei("bestand.csv", "4711;3");
			string strFingerabdruck = "";
			bool bGeaendert = false;
			Assert.True(AI_FTP.TestConnection("127.0.0.1", Environment.UserName, "", iPort, false, AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, ref strFingerabdruck, ref bGeaendert, 0, strSchluessel), AI_FTP.getExceptionMsg());

			// These switches are static. The finally block resets them so later tests in the
			// collection run without upload checks or renaming.
			AI_FTP.setCheckUpload(true);
			AI_FTP.setRenameFile(true);
			try
			{
				// sent as bestand.tmp, checked against the source's length, then renamed; the source is deleted
				Assert.True(AI_FTP.Connect(strQuelle, "bestand.csv", "127.0.0.1", Environment.UserName, "", "/eingang/", iPort, false, true, true,
					AI_FTP.Protocol.SFTP, AI_FTP.FtpSecure.None, 0, strFingerabdruck, false, strSchluessel), AI_FTP.getExceptionMsg());
			}
			finally
			{
				AI_FTP.setCheckUpload(false);
				AI_FTP.setRenameFile(false);
			}
			// Only the renamed file may remain; no temporary name is left behind.
			Assert.Equal(new[] { "bestand.csv" }, Directory.GetFiles(strZiel).Select(Path.GetFileName));
			Assert.Equal("4711;3", File.ReadAllText(Path.Combine(strZiel, "bestand.csv")));
			Assert.False(File.Exists(strQuelle));
		}

		[Fact]
		public void FtpAnmeldungOhneZugangWirdAbgelehnt()
		{
			int iPort = StarteFtp();
			string strQuelle = Datei("bericht.txt", "Umsatz 001");

			// vsftpd allows anonymous logins only, so a named user is refused and its reason ends
			// up in getExceptionMsg.
			Assert.False(AI_FTP.upload(strQuelle, "bericht.txt", "127.0.0.1", "hisfalsch", "geheim", "/upload/", false, iPort, true));
			Assert.Contains("anonymous only", AI_FTP.getExceptionMsg());
			Assert.False(File.Exists(Path.Combine(m_strOrdner, "ftp", "upload", "bericht.txt")));
		}
	}
}
