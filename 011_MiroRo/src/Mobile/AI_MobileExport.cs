/*
 * Builds XML files for a mobile client from local dBase tables and program settings, gzips them,
 * and delivers the compressed files by e-mail or FTP. It also downloads result files from an FTP
 * folder into a local folder. The constructor that is used fixes the transport by setting useMail
 * or useFTP, or neither. export4Inventur runs the table exports one after another. Each export
 * writes into m_tmpFolder and returns the file's path, or an empty string on failure. Compress
 * then adds a .gz copy, sendEmail or sendFTP ships the .gz files, and a finally block deletes both
 * copies. Errors are shown in message boxes and reported as false or empty-string results instead
 * of being rethrown.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using TaldeVik;
using MiroRo.Misc;
using System.IO;
using System.IO.Compression;
using System.Xml;

namespace MiroRo.Mobile
{
    /// <summary>
    /// Holds the connection settings chosen at construction; each constructor sets at most one of
    /// useFTP and useMail, and the temp-path-only one sets neither.
    /// </summary>
    public class AI_MobileExport
    {
        /// <summary>
        /// FTP connection options, passed unchanged to every AI_FTP call and echoed into the
        /// settings XML.
        /// </summary>
        protected bool m_bFtpPassiv;
        protected AI_FTP.Protocol m_FtpProtokoll;
        protected AI_FTP.FtpSecure m_FtpSecure;
        /// <summary>
        /// May be null; every use substitutes an empty string before passing it on or writing it.
        /// </summary>
        protected string m_strFtpFingerprint;

        /// <summary>
        /// After any constructor this ends with a backslash, and every export file is created
        /// directly inside it.
        /// </summary>
        protected string m_tmpFolder = "";

        /// <summary>
        /// Remote folder names that only appear in the settings XML; the transfers in this class
        /// take their remote folder as a method parameter instead.
        /// </summary>
        protected string m_ftpStammdaten = "";
        protected string m_ftpInventurdaten = "";
        protected string m_ftphost = "";
        protected string m_ftpuser = "";
        protected string m_ftppwd = "";
        /// <summary>
        /// The default 21 survives only when the FTP constructor is not used, since that
        /// constructor always overwrites it.
        /// </summary>
        protected int m_ftpport = 21;

        protected string m_mailhost = "";
        protected string m_mailuser = "";
        protected string m_mailpwd = "";
        protected int m_mailport;
        /// <summary>
        /// Stays null unless the mail constructor ran; exportSettings checks for that before
        /// writing the recipient.
        /// </summary>
        protected List<string> m_to;

        protected string m_from = "";
        protected bool m_ssl = false;

        /// <summary>
        /// Set only by the constructors. When both are false, export4Inventur builds and compresses
        /// the files but neither sends nor deletes them.
        /// </summary>
        bool useFTP = false;
        bool useMail = false;

        /// <summary>
        /// ImportInventur clears it on entry and sets NoXML for an empty remote listing; sendFTP
        /// shows its current text in its error box.
        /// </summary>
        public string LASTERROR;

        /// <summary>
        /// Export-only setup with no transport. An empty tempPath selects Path.GetTempPath(); a
        /// null one is not replaced, so the EndsWith call below would throw.
        /// </summary>
        public AI_MobileExport(string tempPath)
        {
            if (tempPath == string.Empty)
                this.m_tmpFolder = System.IO.Path.GetTempPath();
            else this.m_tmpFolder = tempPath;

            // File names are appended by plain concatenation, so the trailing backslash matters:
            // C:\tmp becomes C:\tmp\ and exports land at C:\tmp\saisons.xml rather than
            // C:\tmpsaisons.xml.
            if (!this.m_tmpFolder.EndsWith("\\")) this.m_tmpFolder += "\\";
        }

        /// <summary>
        /// FTP setup: stores host, credentials, port, the two folder names and the protocol
        /// options, and sets useFTP so export4Inventur uploads by FTP and ImportInventur has a
        /// server to list.
        /// </summary>
        public AI_MobileExport(string host, int port, string user, string pwd,
            string folderStamm, string FolderInventurdaten,
            string tempPath = "", bool bPassiv = false, AI_FTP.Protocol FtpProtokoll = AI_FTP.Protocol.Ftp, AI_FTP.FtpSecure FtpSecure = AI_FTP.FtpSecure.None, string strFingerprint = null)
        {
            useFTP = true;
            if (tempPath == "")
                this.m_tmpFolder = System.IO.Path.GetTempPath();
            else this.m_tmpFolder = tempPath;

            if (!this.m_tmpFolder.EndsWith("\\")) this.m_tmpFolder += "\\";

            // Only a non-empty host is stored; an empty one leaves m_ftphost at its empty default.
            // The same pattern keeps user and password as given or empty.
            if (host == string.Empty)
                host = "";
            else this.m_ftphost = host;

            if (user == string.Empty)
                m_ftpuser = "";
            else this.m_ftpuser = user;

            if (pwd == string.Empty)
                this.m_ftppwd = "";
            else this.m_ftppwd = pwd;

            this.m_ftpport = port;
            this.m_ftpStammdaten = folderStamm;
            this.m_ftpInventurdaten = FolderInventurdaten;
            this.m_bFtpPassiv = bPassiv;
            this.m_FtpProtokoll = FtpProtokoll;
            this.m_FtpSecure = FtpSecure;
            this.m_strFtpFingerprint = strFingerprint;
        }

        /// <summary>
        /// Mail setup: stores sender, one recipient, server settings and SSL flag, and sets useMail
        /// so export4Inventur sends the compressed files by e-mail.
        /// </summary>
        public AI_MobileExport(string from, string to, string host, int port, string user, string pwd,
    bool ssl = false,
    string tempPath = "")
        {
            this.m_to = new List<string>();
            useFTP=false;
            useMail = true;

            if (tempPath == "")
                this.m_tmpFolder = System.IO.Path.GetTempPath();
            else this.m_tmpFolder = tempPath;

            if (!this.m_tmpFolder.EndsWith("\\")) this.m_tmpFolder += "\\";

            // An empty host leaves m_mailhost empty, which later makes sendEmail use its built-in
            // server settings instead of the values given here.
            if (host == string.Empty)
                host = "";
            else this.m_mailhost = host;

            this.m_mailport = port;

            if (user == string.Empty)
                m_mailuser = "";
            else this.m_mailuser = user;

            if (pwd == string.Empty)
                this.m_mailpwd = "";
            else this.m_mailpwd = pwd;

            if (from == string.Empty)
                this.m_from = "";
            else this.m_from = from;

            // The list always holds exactly this one recipient, and sendEmail passes the whole
            // list on.
            this.m_to.Add(to);

            this.m_ssl = ssl;

        }

        /// <summary>
        /// Lists remotePath on the FTP server and downloads each entry that matches FileExtension
        /// into localPath, under the same bare name. Returns true when every matching entry was
        /// fetched, or when none matched. Returns false on a failed listing, an empty listing, the
        /// first failed download, or any exception.
        /// </summary>
        public Boolean ImportInventur(	string localPath, 
										string remotePath = "", 
										Boolean deleteIfSuccess = true, 
										string FileExtension = "*")
        {
            this.LASTERROR = "";

            try
            {
                // A null listing returns false with LASTERROR left empty, which lets callers tell
                // it apart from an empty folder, reported as NoXML.
                List<string> li = AI_FTP.directoryListSimple(this.m_ftphost, this.m_ftpuser, this.m_ftppwd, remotePath, this.m_ftpport, this.m_bFtpPassiv, this.m_FtpProtokoll, this.m_FtpSecure, 0, this.m_strFtpFingerprint == null ? string.Empty : this.m_strFtpFingerprint);
                if (li == null)
                {
                    return false;
                }
                if (li.Count() == 0)
                {
                    this.LASTERROR = "NoXML";
                    return false;
                }
                foreach (string file in li)
                {
                    // A case-insensitive suffix test; * accepts every entry. A suffix given
                    // without a dot, such as xml, also matches names that merely end in those
                    // letters.
                    if (file.ToLower().EndsWith(FileExtension.ToLower()) || FileExtension == "*")
                    {
                        // Reduces a listed entry to a bare file name. With remotePath /inv/ and
                        // entry inv/a.xml, the slash-free path inv is removed to give /a.xml, and
                        // the next line strips the slash to leave a.xml. With an empty or
                        // slash-only remotePath, the entry is used as listed.
                        string fn = remotePath.Replace("/","") == "" ? file : file.Replace(remotePath.Replace("/",""), "");
						fn = fn.Replace("/", "");
						// Entries whose local target would not sit directly inside localPath are
						// skipped without error. Examples are names that still contain a backslash
						// or that resolve through .. to another folder.
						if (!IsInsideFolder(localPath, localPath + "\\" + fn))
						{
							continue;
						}
						// fn serves both as the remote name under remotePath and as the local file
						// name. deleteIfSuccess is passed through to AI_FTP.download unchanged.
						if (!AI_FTP.download(	fn,
												localPath + "\\" + fn,
												this.m_ftphost,
												this.m_ftpuser,
												this.m_ftppwd,
												remotePath, 
												deleteIfSuccess,
												this.m_ftpport, 
												this.m_bFtpPassiv, 
												this.m_FtpProtokoll, 
												this.m_FtpSecure, 
												0, 
												this.m_strFtpFingerprint == null ? string.Empty : this.m_strFtpFingerprint)) {
                            // The first failed download ends the loop; files fetched before it
                            // remain in localPath.
                            System.Windows.Forms.MessageBox.Show(fn + " konnte nicht geladen werden Ziel:" + localPath);
                                return false;
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// True only for a direct child of folder. With folder C:\in, the base is C:\in\ (6
        /// characters). C:\in\a.xml is longer, starts with it and has no backslash after position
        /// 6, so it passes. C:\in\sub\a.xml fails the last test. C:\in\..\x.xml resolves to
        /// C:\x.xml and fails the prefix test.
        /// </summary>
        private static bool IsInsideFolder(string folder, string target)
        {
            string baseFull = Path.GetFullPath(folder + "\\");
            string targetFull = Path.GetFullPath(target);
            return targetFull.Length > baseFull.Length
                && targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
                && targetFull.IndexOf('\\', baseFull.Length) < 0;
        }

        /// <summary>
        /// Uploads each listed file into the remote folder path, in list order. It stops at the
        /// first failed upload, leaving earlier files already on the server.
        /// </summary>
        private bool sendFTP(List<string> Zipfiles, string path)
        {
            try
            {
                foreach (string file in Zipfiles)
                {

                    var fi = new FileInfo(file);
                    // The source is the file's full local path, and the remote name is its bare
                    // name, e.g. C:\tmp\saisons.xml.gz is sent as saisons.xml.gz.
                    if (!AI_FTP.upload(fi.FullName,
                        fi.Name,
                        this.m_ftphost,
                        this.m_ftpuser,
                        this.m_ftppwd,
                        path, false,
                        this.m_ftpport,
                        this.m_bFtpPassiv,
                        this.m_FtpProtokoll,
                        this.m_FtpSecure,
                        0,
                        this.m_strFtpFingerprint == null ? string.Empty : this.m_strFtpFingerprint))
                    {
                        return false;
                    }

                }
                return true;
            }
            catch
            {
                System.Windows.Forms.MessageBox.Show(LASTERROR);
                return false;
            }
        }

        /// <summary>
        /// Sends one mail from m_from to the m_to list, with every file in Zipfiles attached and a
        /// fixed subject and body. Returns false when HISMail.send reports failure or anything
        /// throws.
        /// </summary>
        private bool sendEmail(List<string> Zipfiles)
        {
            HISMail m=null;
            try
            {
                m = new HISMail();
                // An empty mail host selects fixed built-in server settings, with port 587 and SSL
                // off. Otherwise the values from the mail constructor are used as stored.
                if (m_mailhost == "")
                {
                    m.Server = "smtp.mailhost.example";
                    m.Port = 587;
                    m.User = "<SMTP_USER>";
                    m.Password = "<SMTP_PASSWORD>";
                    m.SSL = false;
                }
                else
                {
                    m.Server = this.m_mailhost;
                    m.Port = this.m_mailport;
                    m.User = this.m_mailuser;
                    m.Password = this.m_mailpwd;
                    m.SSL = this.m_ssl;
                }

                // Fixed German instruction text sent as the mail body; the subject is always
                // Stammdaten.
                string s = "Bitte alle Dateien in den Ordner Downloads des internen SD-Speichers kopieren";

                if (!m.send(this.m_from, "Stammdaten", s, this.m_to, Zipfiles, null, null))
                {
                    return false;
                }
                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return false;
            }
            finally
            {
                // The mail object is disposed whether sending succeeds, returns false or throws;
                // the null check covers a failure inside the HISMail constructor.
                if (m != null) m.Dispose();

            }
        }
        /// <summary>
        /// Writes a gzip copy next to the file, named by appending .gz, e.g. saisons.xml becomes
        /// saisons.xml.gz. The original is left in place. Returns false only when an exception
        /// occurred, after showing it.
        /// </summary>
        public bool Compress(FileInfo fi)
        {

            try
            {
                using (FileStream fileToCompress = fi.OpenRead())
                {
                    // Hidden files and files whose extension is already .gz are not compressed,
                    // yet the method still returns true for them.
                    if (!((File.GetAttributes(fi.FullName) & FileAttributes.Hidden)
                        == FileAttributes.Hidden) & fi.Extension != ".gz")
                    {

                        // File.Create replaces any existing file of that name.
                        using (FileStream compressedFileStream = File.Create(fi.FullName + ".gz"))
                        {
                            // The inner using disposes the GZipStream before the output file
                            // stream closes, which writes the gzip trailer into the file;
                            // reversing that order would leave an incomplete archive.
                            using (GZipStream compressionStream = new GZipStream(compressedFileStream,
                               CompressionMode.Compress))
                            {
                                fileToCompress.CopyTo(compressionStream);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return false;
            }
        }

        /// <summary>
        /// Runs the exports in a fixed order: settings, seasons, branches, staff, articles, size
        /// grid and EAN codes. It compresses each result and hands the .gz files to the configured
        /// transport; ftpPath is used only for FTP. Returns true when nothing failed, or when no
        /// transport is configured.
        /// </summary>
        public bool export4Inventur(string ftpPath = "./")
        {
            List<string> zip_files = new List<string>();
            List<string> allfiles = new List<string>();

            try
            {
                string fileToZip = string.Empty;
                FileInfo fi;
                // An export that fails returns an empty string and is skipped, so the remaining
                // exports still run and the delivered set simply lacks that file.
                fileToZip = this.exportSettings();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    // A compression failure aborts the whole run. The finally block still removes
                    // the files created up to that point when a transport is configured.
                    if(!(this.Compress(fi))){
                        return false;
                    }
                    // Only the .gz paths go into allfiles and so into the transfer; zip_files
                    // keeps the plain XML paths solely for cleanup.
                    allfiles.Add(fileToZip + ".gz");
                }


                fileToZip = this.exportSaisons();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    if (!(this.Compress(fi)))
                    {
                        return false;
                    }
                    allfiles.Add(fileToZip + ".gz");
                }

                fileToZip = this.exportFilialen();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    if (!(this.Compress(fi)))
                    {
                        return false;
                    }
                    allfiles.Add(fileToZip + ".gz");
                }

                fileToZip = this.exportPersonal();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    if (!(this.Compress(fi)))
                    {
                        return false;
                    }
                    allfiles.Add(fileToZip + ".gz");
                }

                fileToZip = this.exportArtikel();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    if (!(this.Compress(fi)))
                    {
                        return false;
                    }
                    allfiles.Add(fileToZip + ".gz");
                }

                fileToZip = this.exportGG();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    if (!(this.Compress(fi)))
                    {
                        return false;
                    }
                    allfiles.Add(fileToZip + ".gz");
                }


                fileToZip = this.ExportEAN();
                if (fileToZip != string.Empty)
                {
                    zip_files.Add(fileToZip);
                    fi = new FileInfo(fileToZip);
                    if (!(this.Compress(fi)))
                    {
                        return false;
                    }
                    allfiles.Add(fileToZip + ".gz");
                }

                // Mail takes precedence over FTP. With neither flag set, nothing is sent and the
                // method reaches return true.
                if (useMail)
                {
                    if (!sendEmail(allfiles)) { return false; };
                }
                else
                {
                    if (useFTP)
                    {
                        if (!sendFTP(allfiles, ftpPath)) { return false; }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return false;
            }
            finally
            {
                // Cleanup runs after success and failure alike, but only with a configured
                // transport. Export-only instances leave both the XML and .gz files in the temp
                // folder for the caller.
                if (useMail || useFTP)
                {
                    foreach (string fileToremove in zip_files)
                    {
                        File.Delete(fileToremove);
                    }
                    foreach (string fileToremove in allfiles)
                    {
                        File.Delete(fileToremove);
                    }
                }


            }
        }

        /// <summary>
        /// The exports build their XML in a StringBuilder and write it with File.AppendAllText,
        /// which writes UTF-8; this writer gives the XML declaration that encoding.
        /// </summary>
        private class Utf8StringWriter : StringWriter
        {
            public Utf8StringWriter(StringBuilder sb) : base(sb) { }
            /// <summary>
            /// Makes the XmlWriter declare encoding utf-8 instead of the UTF-16 a StringWriter
            /// reports by default.
            /// </summary>
            public override Encoding Encoding { get { return Encoding.UTF8; } }
        }

        /// <summary>
        /// ExportSettings
        /// </summary>
        /// <returns>complete filename</returns>
        private string exportSettings()
        {
            string fileName = this.m_tmpFolder + "hissettings.xml";
            try
            {
                // AppendAllText appends, so a file left over from an earlier run must be removed
                // first, or the new document would follow the old one.
                if (File.Exists(fileName))
                    File.Delete(fileName);

                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                // XmlWriter.Create ignores this Encoding setting when it is given a TextWriter;
                // the declaration takes UTF-8 from Utf8StringWriter instead.
                settings.Encoding = Encoding.ASCII;
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    // Passing true adds standalone="yes" to the XML declaration.
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    writer.WriteStartElement("settings");
                    writer.WriteStartAttribute("sofortbuchen");
                    writer.WriteValue("0");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("filiale");
                    writer.WriteValue("0");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("personal");
                    writer.WriteValue("0");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("regal");
                    writer.WriteValue("1");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("barcodetyp");
                    string ean = DBMem.GetMemStr("SYSTEM.MEM", "P_QUERSUM");
                    writer.WriteValue(ean);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("engine");
                    writer.WriteValue("dummy");
                    writer.WriteEndAttribute();

                    //ftp server mailserver
                    writer.WriteStartAttribute("ftpserver");
                    writer.WriteValue(this.m_ftphost);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("ftpuser");
                    writer.WriteValue(this.m_ftpuser);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("ftppassword");
                    writer.WriteValue(this.m_ftppwd);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("ftpport");
                    // The port goes out as a number. The three options below use ToString, so they
                    // carry the enum member names and True/False.
                    writer.WriteValue(this.m_ftpport);
                    writer.WriteEndAttribute();
                    writer.WriteAttributeString("ftppassiv", this.m_bFtpPassiv.ToString());
                    writer.WriteAttributeString("ftpprotokoll", this.m_FtpProtokoll.ToString());
                    writer.WriteAttributeString("ftpsecure", this.m_FtpSecure.ToString());
                    writer.WriteAttributeString("ftpfp", this.m_strFtpFingerprint == null ? string.Empty : this.m_strFtpFingerprint);
                    // The folder attributes are crossed over: ftpfolderup carries
                    // m_ftpInventurdaten and ftpfolderdown carries m_ftpStammdaten.
                    writer.WriteStartAttribute("ftpfolderup");
                    writer.WriteValue(this.m_ftpInventurdaten);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("ftpfolderdown");
                    writer.WriteValue(this.m_ftpStammdaten);
                    writer.WriteEndAttribute();

                    //Mail
                    writer.WriteStartAttribute("from");
                    writer.WriteValue(this.m_from);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("to");
                    // m_to is null unless the mail constructor was used, and then an empty
                    // attribute is written.
                    if (this.m_to != null)
                    {
                        writer.WriteValue(this.m_to);
                    }
                    else
                    {
                        writer.WriteValue("");
                    }
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("cc");
                    writer.WriteValue("");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("bcc");
                    writer.WriteValue("");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("subject");
                    writer.WriteValue("Inventur");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("body");
                    writer.WriteValue("Anbei die Erfassungen");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("mailserver");
                    // Only the active transport's fields are filled. In FTP mode these mail fields
                    // keep their empty defaults, and in mail mode the FTP ones do, except ftpport,
                    // which stays 21.
                    writer.WriteValue(this.m_mailhost);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("mailuser");
                    writer.WriteValue(this.m_mailuser);
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("mailpassword");
                    writer.WriteValue(this.m_mailpwd);
                    writer.WriteEndAttribute();
					
					writer.WriteStartAttribute("mailport");
                    writer.WriteValue(this.m_mailport);
                    writer.WriteEndAttribute();
					
					writer.WriteStartAttribute("mailssl");
					// WriteValue(bool) writes XML boolean text, true or false, unlike the
					// True/False produced by ToString for ftppassiv above.
					writer.WriteValue(this.m_ssl);
					writer.WriteEndAttribute();					

                    writer.WriteStartAttribute("maske");
                    string maske = DBMem.GetMemStr("ARTIKNR.MEM", "A_MASKE");
                    writer.WriteValue(maske);
                    writer.WriteEndAttribute();
					
                    writer.WriteStartAttribute("Sound");
                    writer.WriteValue("1");
                    writer.WriteEndAttribute();
                    writer.WriteStartAttribute("Sound2");
                    writer.WriteValue("0");
                    writer.WriteEndAttribute();					

                    writer.WriteEndElement();
                    writer.WriteEndDocument();

                }
                // The document is appended in one piece after the writer is disposed, so its
                // closing tags are already in sb.
                System.IO.File.AppendAllText(fileName, sb.ToString());
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Writes every record of saisons.dbf as a saisons element with nummer, text, von and bis
        /// attributes. Returns the XML path, or an empty string after showing the error.
        /// </summary>
        private string exportSaisons()
        {
            string scadp = "saisons.dbf";
            // The file name drops underscores and the .dbf suffix and lower-cases the rest, so
            // saisons.dbf becomes saisons.xml in the temp folder.
            String fileName = m_tmpFolder + scadp.ToLower().Replace("_", "").Replace(".dbf", "") + ".xml";
            DBDatei mydb;
            long Counter = 0L;
            try
            {
                if (System.IO.File.Exists(fileName))
                    System.IO.File.Delete(fileName);

                mydb = new DBDatei(scadp);
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                settings.Encoding = Encoding.ASCII;
                Int32 tmpCounter = 0;
                // Positions on the first record; the loop then advances with HISSkip until eof,
                // and an empty table yields just an empty root element.
                mydb.HISTop();
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    while (!(mydb.eof()))
                    {
                        Counter++;
                        tmpCounter++;
                        writer.WriteStartElement(scadp.ToLower().Replace(".dbf", ""));
                        writer.WriteStartAttribute("nummer");
                        // nummer here is the running record count starting at 1, not a column of
                        // the table.
                        writer.WriteValue(Counter.ToString());
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("text");
                        writer.WriteValue(mydb.GetTrim("text"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("von");
                        writer.WriteValue(mydb.GetTrim("von"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("bis");
                        writer.WriteValue(mydb.GetTrim("bis"));
                        writer.WriteEndAttribute();
                        writer.WriteEndElement();
                        // Every 1000 records the collected text is appended to the file and sb is
                        // emptied, which bounds memory use. The writer only ever appends to that
                        // same sb, so any text it still buffers lands after the flushed part and
                        // the file stays one continuous document.
                        if (tmpCounter == 1000)
                        {
                            System.IO.File.AppendAllText(fileName, sb.ToString());
                            sb.Clear();
                            tmpCounter = 0;
                        }
                        mydb.HISSkip();
                    }
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                // Placed after the using block so that disposing the writer has flushed the
                // closing root tag and any buffered text into sb.
                System.IO.File.AppendAllText(fileName, sb.ToString());
                mydb.close();
                mydb.Dispose();
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Writes every record of filialen.dbf as a filialen element with trimmed nummer, firma,
        /// name1 and name2, using the same 1000-record chunked append as exportSaisons. Returns the
        /// path or an empty string.
        /// </summary>
        private string exportFilialen()
        {
            string scadp = "filialen.dbf";
            String fileName = this.m_tmpFolder + scadp.ToLower().Replace("_", "").Replace(".dbf", "") + ".xml";
            DBDatei mydb;
            long Counter = 0L;
            int tmpCounter = 0;
            try
            {
                if (System.IO.File.Exists(fileName))
                    System.IO.File.Delete(fileName);

                mydb = new DBDatei(scadp);
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                settings.Encoding = Encoding.ASCII;
                mydb.HISTop();
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    while (!(mydb.eof()))
                    {
                        Counter++;
                        tmpCounter++;
                        writer.WriteStartElement(scadp.ToLower().Replace(".dbf", ""));
                        writer.WriteStartAttribute("nummer");
                        writer.WriteValue(mydb.GetTrim("nummer"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("firma");
                        writer.WriteValue(mydb.GetTrim("firma"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("name1");
                        writer.WriteValue(mydb.GetTrim("name1"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("name2");
                        writer.WriteValue(mydb.GetTrim("name2"));
                        writer.WriteEndAttribute();
                        writer.WriteEndElement();
                        if (tmpCounter == 1000)
                        {
                            System.IO.File.AppendAllText(fileName, sb.ToString());
                            sb.Clear();
                            tmpCounter = 0;
                        }
                        mydb.HISSkip();
                    }
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                System.IO.File.AppendAllText(fileName, sb.ToString());
                mydb.close();
                mydb.Dispose();
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Writes every record of personal.dbf as a personal element with trimmed nummer, vorname
        /// and nachname, using the same chunked append. Returns the path or an empty string.
        /// </summary>
        private string exportPersonal()
        {
            string scadp = "personal.dbf";
            String fileName = this.m_tmpFolder + scadp.ToLower().Replace("_", "").Replace(".dbf", "") + ".xml";
            DBDatei mydb;
            int tmpCounter = 0;
            long Counter = 0L;
            try
            {
                if (System.IO.File.Exists(fileName))
                    System.IO.File.Delete(fileName);

                mydb = new DBDatei(scadp);
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                settings.Encoding = Encoding.ASCII;
                mydb.HISTop();
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    while (!(mydb.eof()))
                    {
                        Counter++;
                        tmpCounter++;
                        writer.WriteStartElement(scadp.ToLower().Replace(".dbf", ""));
                        writer.WriteStartAttribute("nummer");
                        writer.WriteValue(mydb.GetTrim("nummer"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("vorname");
                        writer.WriteValue(mydb.GetTrim("vorname"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("nachname");
                        writer.WriteValue(mydb.GetTrim("nachname"));
                        writer.WriteEndAttribute();
                        writer.WriteEndElement();
                        if (tmpCounter == 1000)
                        {
                            System.IO.File.AppendAllText(fileName, sb.ToString());
                            sb.Clear();
                            tmpCounter = 0;
                        }
                        mydb.HISSkip();
                    }
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                System.IO.File.AppendAllText(fileName, sb.ToString());
                mydb.close();
                mydb.Dispose();
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Writes every record of artikel.dbf as an artikel element with eleven trimmed article
        /// columns. It adds granf and grend looked up in preisgrp by the article's iartnr, and
        /// returns the path or an empty string.
        /// </summary>
        private string exportArtikel()
        {
            string scadp = "artikel.dbf";
            String fileName = this.m_tmpFolder + scadp.ToLower().Replace("_", "").Replace(".dbf", "") + ".xml";
            DBDatei mydb;
            DBDatei pgrp;
            long Counter = 0L;
            int tmpCounter = 0;
            try
            {
                if (System.IO.File.Exists(fileName))
                    System.IO.File.Delete(fileName);

                mydb = new DBDatei(scadp);
                // A second table, used only for the per-article lookup below.
                pgrp = new DBDatei("preisgrp");
                pgrp.select("preisgrp");
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                settings.Encoding = Encoding.ASCII;
                mydb.HISTop();
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    while (!(mydb.eof()))
                    {
                        Counter++;
                        tmpCounter++;
                        writer.WriteStartElement(scadp.ToLower().Replace(".dbf", ""));

                        writer.WriteStartAttribute("iartnr");
                        writer.WriteValue(mydb.GetTrim("iartnr"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("artikel_nr");
                        writer.WriteValue(mydb.GetTrim("artikel_nr"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("lieferant");
                        writer.WriteValue(mydb.GetTrim("lieferant"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("bezeich");
                        writer.WriteValue(mydb.GetTrim("bezeich"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("groess");
                        writer.WriteValue(mydb.GetTrim("groess"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("farbe");
                        writer.WriteValue(mydb.GetTrim("farbe"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("saison");
                        writer.WriteValue(mydb.GetTrim("saison"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("form");
                        writer.WriteValue(mydb.GetTrim("form"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("weite");
                        writer.WriteValue(mydb.GetTrim("weite"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("material");
                        writer.WriteValue(mydb.GetTrim("material"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("lief_nr");
                        writer.WriteValue(mydb.GetTrim("lief_nr"));
                        writer.WriteEndAttribute();

                        // The seek uses the untrimmed iartnr. Any result other than __r4after
                        // counts as a hit and takes granf and grend from the preisgrp record;
                        // otherwise both are written as 0.
                        if (pgrp.HISSeek(mydb.GetStr("iartnr")) != DBCode.__r4after)
                        {
                            writer.WriteStartAttribute("granf");
                            writer.WriteValue(pgrp.GetTrim("granf"));
                            writer.WriteEndAttribute();
                            writer.WriteStartAttribute("grend");
                            writer.WriteValue(pgrp.GetTrim("grend"));
                            writer.WriteEndAttribute();
                        }
                        else
                        {
                            writer.WriteStartAttribute("granf");
                            writer.WriteValue("0");
                            writer.WriteEndAttribute();
                            writer.WriteStartAttribute("grend");
                            writer.WriteValue("0");
                            writer.WriteEndAttribute();
                        }
                        writer.WriteEndElement();
                        if (tmpCounter == 1000)
                        {
                            System.IO.File.AppendAllText(fileName, sb.ToString());
                            sb.Clear();
                            tmpCounter = 0;
                        }
                        mydb.HISSkip();
                    }
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                System.IO.File.AppendAllText(fileName, sb.ToString());
                mydb.close();
                mydb.Dispose();
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

        /// <summary>
        /// Writes every field of every record of lieferer.dbf to lieferer.xml through the generic
        /// exporter, with no record limit.
        /// </summary>
        private string ExportLieferanten()
        {
            return ExportDBaseFile("lieferer.dbf", 0L);
        }

        /// <summary>
        /// Writes ean_code.dbf through the generic exporter as eancode.xml with eancode elements;
        /// returns the path or an empty string.
        /// </summary>
        public string ExportEAN()
        {
            return ExportDBaseFile("ean_code.dbf", 0L);
        }

        /// <summary>
        /// Writes groessen.dbf as groessen elements with nummer, txt and one attribute per size
        /// column. The size columns come after a leading element holding the column count.
        /// </summary>
        public string exportGG()
        {
            string scadp = "groessen.dbf";
            String fileName = this.m_tmpFolder + scadp.ToLower().Replace("_", "").Replace(".dbf", "") + ".xml";
            DBDatei mydb;
            long Counter = 0L;
            int tmpCounter = 0;
            try
            {
                if (System.IO.File.Exists(fileName))
                    System.IO.File.Delete(fileName);

                mydb = new DBDatei(scadp);
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                settings.Encoding = Encoding.ASCII;
                mydb.HISTop();
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    // This header element comes before all records and carries
                    // AI_Einstellungen.MaxGroesse, the number of GR attributes in each record.
                    writer.WriteStartElement("maxgroesse");
                    writer.WriteStartAttribute("groesse");
                    writer.WriteValue(AI_Einstellungen.MaxGroesse);
                    writer.WriteEndAttribute();
                    writer.WriteEndElement();

                    while (!(mydb.eof()))
                    {
                        Counter++;
                        tmpCounter++;
                        writer.WriteStartElement(scadp.ToLower().Replace(".dbf", ""));

                        writer.WriteStartAttribute("nummer");
                        writer.WriteValue(mydb.GetTrim("nummer"));
                        writer.WriteEndAttribute();
                        writer.WriteStartAttribute("txt");
                        writer.WriteValue(mydb.GetTrim("txt"));
                        writer.WriteEndAttribute();
                        // With MaxGroesse 3 each record gets GR1, GR2 and GR3; with zero or less
                        // it gets none. Every such column is read by name, so the table must have
                        // it.
                        for (int gr = 1; gr <= AI_Einstellungen.MaxGroesse; gr++)
                        {
                            string grFeld = "GR" + gr.ToString();
                            writer.WriteStartAttribute(grFeld);
                            writer.WriteValue(mydb.GetTrim(grFeld));
                            writer.WriteEndAttribute();
                        }

                        writer.WriteEndElement();
                        if (tmpCounter == 1000)
                        {
                            System.IO.File.AppendAllText(fileName, sb.ToString());
                            sb.Clear();
                            tmpCounter = 0;
                        }
                        mydb.HISSkip();
                    }
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                System.IO.File.AppendAllText(fileName, sb.ToString());
                mydb.close();
                mydb.Dispose();
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

        // limit = 0 unendlich
        private string ExportDBaseFile(string DBFName, long limit = 0L)
        {
            // The file name and, below, the record element name drop underscores and the suffix,
            // so ean_code.dbf gives eancode.xml with eancode elements.
            string fileName = this.m_tmpFolder + DBFName.ToLower().Replace("_", "").Replace(".dbf", "") + ".xml";
            DBDatei mydb;
            long Counter = 0L;
            int tmpCounter = 0;
            try
            {
                if (System.IO.File.Exists(fileName))
                    System.IO.File.Delete(fileName);

                mydb = new DBDatei(DBFName);
                StringBuilder sb = new StringBuilder();
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.NewLineOnAttributes = true;
                settings.Encoding = Encoding.ASCII;
                mydb.HISTop();
                using (XmlWriter writer = XmlWriter.Create(new Utf8StringWriter(sb), settings))
                {
                    writer.WriteStartDocument(true);
                    writer.WriteStartElement("root");
                    // This header is named maxgreosse, unlike exportGG's maxgroesse, and its value
                    // is written as a string; a reader of these files has to match this exact
                    // name.
                    writer.WriteStartElement("maxgreosse");
                    writer.WriteStartAttribute("groesse");
                    writer.WriteValue(AI_Einstellungen.MaxGroesse.ToString());
                    writer.WriteEndAttribute();
                    writer.WriteEndElement();
                    while (!(mydb.eof()))
                    {
                        Counter++;
                        tmpCounter++;
                        writer.WriteStartElement(DBFName.ToLower().Replace(".dbf", "").Replace("_", ""));
                        // Fields are numbered from 1 through numFields inclusive. Each becomes an
                        // attribute named by its lower-cased field name, in table order.
                        for (int i = 1; i <= mydb.numFields(); i++)
                        {
                            string typ;
                            string bezeich = mydb.GetFeldName(i, out typ);
                            String tmpazText = bezeich.ToLower();
                            writer.WriteStartAttribute(tmpazText);
                            // A field named az still gets its attribute, but it is left empty and
                            // its value is never read.
                            if (tmpazText != "az")
                            {
                                // The field's type code picks the reader. B and C give trimmed
                                // text and D comes from GetDatum4. F and N are written via
                                // ToString of the double and integer readers, and the double
                                // follows the current culture. L gives True or False. G, M and any
                                // other code give untrimmed GetStr text.
                                switch (typ)
                                {
                                    case "B":
                                        {
                                            writer.WriteValue(mydb.GetTrim(i));
                                        }
                                        break;

                                    case "C":
                                        {
                                            writer.WriteValue(mydb.GetTrim(i));
                                        }
                                        break;

                                    case "D":
                                        {
                                            writer.WriteValue(mydb.GetDatum4(i));
                                        }
                                        break;

                                    case "F":
                                        {
                                            writer.WriteValue(mydb.GetDouble(i).ToString());
                                        }
                                        break;

                                    case "G":
                                        {
                                            writer.WriteValue(mydb.GetStr(i));
                                        }
                                        break;

                                    case "L":
                                        {
                                            writer.WriteValue(mydb.GetBool(i).ToString());
                                        }
                                        break;

                                    case "M":
                                        {
                                            writer.WriteValue(mydb.GetStr(i));
                                        }
                                        break;

                                    case "N":
                                        {
                                            writer.WriteValue(mydb.GetInt(i).ToString());
                                        }
                                        break;

                                    default:
                                        {
                                            writer.WriteValue(mydb.GetStr(i));
                                        }
                                        break;
                                }
                            }
                            writer.WriteEndAttribute();
                        }
                        writer.WriteEndElement();
                        if (tmpCounter == 1000)
                        {
                            System.IO.File.AppendAllText(fileName, sb.ToString());
                            sb.Clear();
                            tmpCounter = 0;
                        }
                        mydb.HISSkip();
                        // The check comes after the record is written and the cursor advanced.
                        // With limit 5, Counter reaches 6 before the break, so limit + 1 records
                        // are written; 0 means no limit.
                        if (limit > 0L && Counter > limit) { break; }
                    }
                    writer.WriteEndElement();
                    writer.WriteEndDocument();
                }
                System.IO.File.AppendAllText(fileName, sb.ToString());
                mydb.close();
                mydb.Dispose();
                return fileName;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.ToString());
                return string.Empty;
            }
        }

    }
}
