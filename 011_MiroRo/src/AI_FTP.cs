/*
 * Wraps the WinSCP .NET session API in static one-shot helpers for FTP, FTPS and SFTP. Each remote
 * operation normalises the remote directory with checkFormatFTPDIRECTORY, opens a fresh session
 * through getSession, does one transfer, listing, move, delete or existence query, and closes and
 * disposes the session in its finally block. Connection data travels as parameters on every call.
 * Behaviour switches such as executable path, error dialog, progress reporting, host-key policy,
 * directory normalisation, temporary upload names and upload verification live in static fields,
 * are set beforehand through the setters and apply to every later call. Most failures are caught:
 * the message goes to m_strExceptionMsg, optionally into a MessageBox, and the method returns
 * false, null, 0, -1 or an empty string. The nested classes copy WinSCP file and permission data
 * into plain read-only objects, and the local Protocol and FtpSecure enums are translated into
 * WinSCP's own.
 */
using TaldeVik;
using WinSCP;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using System;
using System.IO;

namespace MiroRo
{
    /// <summary>
    /// Static class: every flag and the last error message below are process-wide and shared by all
    /// callers and threads. A setting changed for one call stays in effect for all later calls
    /// until it is set again.
    /// </summary>
    public static class AI_FTP
    {
        /// <summary>
        /// Folder prefix for WINSCP.EXE. getSession and scanFingerprint append "WINSCP.EXE"
        /// directly to it, so it must end with a path separator, e.g. "C:\\Tools\\" becomes
        /// "C:\\Tools\\WINSCP.EXE". An empty value makes both use DBCode.GetSCHUH() +
        /// "DLL\\WINSCP.EXE" instead.
        /// </summary>
        private static string m_strExecutablePath = "";
        /// <summary>
        /// When true, every caught exception also opens a modal MessageBox, which blocks the
        /// calling thread until it is closed. m_strExceptionMsg is filled either way.
        /// </summary>
        private static bool m_bShowErrorMsg = true;
        /// <summary>
        /// Text of the last caught exception. Most operations and getSession reset it to empty at
        /// their start, so it only describes the most recent failing step and has to be read right
        /// after that call.
        /// </summary>
        private static string m_strExceptionMsg = "";
        /// <summary>
        /// Read only inside getSession, so only sessions opened while it is true forward progress
        /// to AIFileTransferProgressEventHandler.
        /// </summary>
        private static bool m_bReportProgressActive = false;
        /// <summary>
        /// For SFTP it selects SshHostKeyPolicy.GiveUpSecurityAndAcceptAny instead of Check. For
        /// FTPS it is copied to GiveUpSecurityAndAcceptAnyTlsHostCertificate. Plain FTP ignores it.
        /// </summary>
        private static bool m_bGiveUpSecurity = false;

        /// <summary>
        /// When false, checkFormatFTPDIRECTORY returns its input unchanged. Callers then have to
        /// pass directories that already end with "/", because every operation appends file names
        /// by plain string concatenation.
        /// </summary>
        private static bool m_bCheckFormatFTPDIRECTORY = true;

        /// <summary>
        /// Used by Connect and SendFilesOnFTPServer: the extension after the last dot is replaced
        /// by ".tmp" for the upload, and the file is moved to its real name only when the upload
        /// (and, if enabled, the check) succeeded.
        /// </summary>
        private static bool m_bRenameFile = false; // Umbenennen nach Übertragung in richtigen Dateinamen, z.B. (.tmp)
        /// <summary>
        /// The check compares the remote Length with the local file length. A mismatch makes the
        /// upload count as failed and also suppresses the rename to the final name.
        /// </summary>
        private static bool m_bCheckUpload = false; // Überprüfung nach Upload: Existenz und Dateigröße


        /// <summary>
        /// Raised with a null sender by SessionFileTransferProgress, and only for sessions opened
        /// while m_bReportProgressActive is true. Handlers receive a freshly built
        /// AI_FileTransferProgressEventArgs, not WinSCP's own args.
        /// </summary>
        public static event System.EventHandler<AI_FileTransferProgressEventArgs> AIFileTransferProgressEventHandler =
            delegate(Object b, AI_FileTransferProgressEventArgs e) // wenn noch kein Eventhändler zugewiesen ist
            {
                // muss es trotzdem immer eine Funktion geben
                // und wenn das Event getriggert wird, dann funktioniert es
                // sonst NullReferenceException
            };

        /// <summary>
        /// Fallback for every call whose TimeOut is 0 or negative; getSession and scanFingerprint
        /// both substitute it in the same way.
        /// </summary>
        static int m_iTimeout = 60000; // ms = 60 Sekunden


        #region getFTPArtList
        public static SortedList<AI_FTPArt, string> getFTPArtList()
        {
            // Keys sort by enum value, so enumerating the list yields FTP, FTPS_Implicit,
            // FTPS_Explicit, SFTP regardless of the initializer order. A label is needed here for
            // every AI_FTPArt value that a list should offer.
            SortedList<AI_FTPArt, string> oSLFTPArtList = new SortedList<AI_FTPArt, string>() {
                {AI_FTPArt.FTP, "FTP"},
                {AI_FTPArt.FTPS_Implicit, "FTPS TLS/SSL implizit"},
                {AI_FTPArt.FTPS_Explicit, "FTPS TLS/SSL explizit"},
                {AI_FTPArt.SFTP, "SFTP SSH2"} };
            // A new list is built on every call, so a caller can change or bind it without
            // affecting other callers.
            return oSLFTPArtList;
        }
        #endregion



        #region getStandardPort
        public static int getStandardPort(AI_FTPArt iFTPArt)
        {
            // Splits the combined choice and reuses the two-argument overload. Example:
            // FTPS_Implicit gives (Ftp, Implicit) and therefore 990; SFTP gives (SFTP, None) and
            // therefore 22.
            return getStandardPort(getProtokoll(iFTPArt), getFtpSecure(iFTPArt));
        }

        /// <summary>
        /// Gibt den Standard-Port der FTP-Variante wieder.
        /// </summary>
        /// <returns></returns>
        public static int getStandardPort(Protocol FTP_PROTOKOLL, FtpSecure FTP_SECURE)
        {
            // 21 is the plain FTP control port and also the result for explicit FTPS and for any
            // enum value the switch does not match.
            int iPort = 21;

            switch (FTP_PROTOKOLL)
            {
                case Protocol.Ftp: // auch FTPS
                    switch (FTP_SECURE)
                    {
                        // Implicit FTPS starts TLS immediately and uses its own well-known port
                        // 990; explicit FTPS upgrades the normal control connection and stays on
                        // 21.
                        case FtpSecure.Implicit:
                            iPort = 990;
                            break;
                        case FtpSecure.Explicit:
                            iPort = 21;
                            break;
                        default:
                            iPort = 21;
                            break;
                    }
                    break;
                // SFTP runs over SSH on port 22, whatever FTP_SECURE holds.
                case Protocol.SFTP:
                    iPort = 22;
                    break;
                default:
                    iPort = 21;
                    break;
            }

            return iPort;
        }
        #endregion

        #region getFtpArt
        /// <summary>
        /// Inverse of getProtokoll plus getFtpSecure: SFTP wins whatever sec says, otherwise sec
        /// picks the FTPS variant. Round trip example: FTPS_Explicit gives (Ftp, Explicit), which
        /// maps back to FTPS_Explicit.
        /// </summary>
        public static AI_FTPArt getFTPArt(Protocol proto, FtpSecure sec)
        {
            if (proto == Protocol.SFTP)
            {
                return AI_FTPArt.SFTP;
            }
            else // (proto == FTP) 
            {
                if (sec == FtpSecure.Explicit)
                {
                    return AI_FTPArt.FTPS_Explicit;
                }
                else if (sec == FtpSecure.Implicit)
                {
                    return AI_FTPArt.FTPS_Implicit;
                }
                else
                {
                    // FtpSecure.None, or any value not matched above, means unencrypted FTP.
                    return AI_FTPArt.FTP;
                }
            }
        }

        /// <summary>
        /// Ermittelt aus der gewünschten FTP-Verbindung-Art das FTP-Protokoll.
        /// </summary>
        /// <returns></returns>
        public static Protocol getProtokoll(AI_FTPArt iFTPArt)
        {
            // Both FTPS kinds and plain FTP share Protocol.Ftp; only the FtpSecure value from
            // getFtpSecure tells them apart.
            Protocol FTP_PROTOKOLL;
            switch (iFTPArt)
            {
                case AI_FTPArt.FTPS_Implicit:
                    FTP_PROTOKOLL = Protocol.Ftp;
                    break;
                case AI_FTPArt.FTPS_Explicit:
                    FTP_PROTOKOLL = Protocol.Ftp;
                    break;
                case AI_FTPArt.SFTP:
                    FTP_PROTOKOLL = Protocol.SFTP;
                    break;
                default:
                    // Plain FTP and any unknown value fall back to the FTP protocol.
                    FTP_PROTOKOLL = Protocol.Ftp;
                    break;
            }
            return FTP_PROTOKOLL;
        }

        /// <summary>
        /// Ermittelt aus der gewünschten FTP-Verbindung-Art die Verschlüsselung.
        /// </summary>
        /// <returns></returns>
        public static FtpSecure getFtpSecure(AI_FTPArt iFTPArt)
        {
            // SFTP maps to None because its encryption comes from SSH, not TLS; only the two FTPS
            // kinds produce a TLS mode.
            FtpSecure FTP_SECURE;
            switch (iFTPArt)
            {
                case AI_FTPArt.FTPS_Implicit:
                    FTP_SECURE = FtpSecure.Implicit;
                    break;
                case AI_FTPArt.FTPS_Explicit:
                    FTP_SECURE = FtpSecure.Explicit;
                    break;
                case AI_FTPArt.SFTP:
                    FTP_SECURE = FtpSecure.None;
                    break;
                default:
                    FTP_SECURE = FtpSecure.None;
                    break;
            }
            return FTP_SECURE;
        }
        #endregion


        #region getStandardTimeOut
        public static int getStandardTimeOut()
        {
            // Callers can show this as the default; passing 0 as TimeOut to any operation has the
            // same effect.
            return m_iTimeout;
        }
        #endregion


        #region toDataClasses
        /// <summary>
        /// Copies every WinSCP property into the library-independent AI_RemoteFileInfo, so callers
        /// of the list methods need no WinSCP types. FilePermissions is checked for null because a
        /// WinSCP entry may carry none, and the copy then holds null as well.
        /// </summary>
        private static AI_RemoteFileInfo ToAI_RemoteFileInfo(WinSCP.RemoteFileInfo oWinSCPRemoteFileInfo)
        {
            return new AI_RemoteFileInfo(
                oWinSCPRemoteFileInfo.FileType,
                oWinSCPRemoteFileInfo.FullName,
                oWinSCPRemoteFileInfo.Group,
                oWinSCPRemoteFileInfo.IsDirectory,
                oWinSCPRemoteFileInfo.IsParentDirectory,
                oWinSCPRemoteFileInfo.IsThisDirectory,
                oWinSCPRemoteFileInfo.LastWriteTime,
                oWinSCPRemoteFileInfo.Length,
                oWinSCPRemoteFileInfo.Length32,
                oWinSCPRemoteFileInfo.Name,
                oWinSCPRemoteFileInfo.Owner,
                (oWinSCPRemoteFileInfo.FilePermissions == null ? null : ToAI_AI_FilePermissions(oWinSCPRemoteFileInfo.FilePermissions))
            );
        }
        /// <summary>
        /// Field-by-field copy in the parameter order of the AI_FilePermissions constructor. Most
        /// arguments are bool, so two swapped arguments would still compile and silently exchange
        /// flags.
        /// </summary>
        private static AI_FilePermissions ToAI_AI_FilePermissions(WinSCP.FilePermissions oWinSCPFilePermissions)
        {
            return new AI_FilePermissions(
                oWinSCPFilePermissions.Numeric,
                oWinSCPFilePermissions.Octal,
                oWinSCPFilePermissions.UserExecute,
                oWinSCPFilePermissions.UserRead,
                oWinSCPFilePermissions.UserWrite,
                oWinSCPFilePermissions.GroupExecute,
                oWinSCPFilePermissions.GroupRead,
                oWinSCPFilePermissions.GroupWrite,
                oWinSCPFilePermissions.OtherExecute,
                oWinSCPFilePermissions.OtherRead,
                oWinSCPFilePermissions.OtherWrite,
                oWinSCPFilePermissions.SetGid,
                oWinSCPFilePermissions.SetUid,
                oWinSCPFilePermissions.Sticky,
                oWinSCPFilePermissions.Text
            );
        }
        #endregion



        #region setExecutablePath
        /// <summary>
        /// Speichert Programmpfad schon vor Befehlsaufruf.
        /// </summary>
        /// <param name="strExecutablePath"></param>
        public static void setExecutablePath(string strExecutablePath)
        {
            // Stored without any check and read by every session created afterwards, including the
            // one scanFingerprint uses. The value has to end with a separator, because the
            // executable name is appended directly.
            m_strExecutablePath = strExecutablePath;
        }
        #endregion

        #region setShowErrorMsg
        /// <summary>
        /// Zum Aktivieren/Deaktivieren der Fehlermeldungsanzeige.
        /// </summary>
        /// <param name="bShowErrorMsg">True = eingeschaltet, False = ausgeschaltet</param>
        public static void setShowErrorMsg(bool bShowErrorMsg)
        {
            // Only controls the dialog; the error text is still stored in m_strExceptionMsg and
            // stays readable through getExceptionMsg.
            m_bShowErrorMsg = bShowErrorMsg;
        }
        #endregion


        #region setReportProgress
        /// <summary>
        /// Ermöglicht das Melden des Transferfortschrittes.
        /// </summary>
        /// <param name="bActive"></param>
        public static void setReportProgress(bool bActive)
        {
            // Only sessions created after this call get the progress subscription; an open session
            // keeps whatever it had.
            m_bReportProgressActive = bActive;
        }
        #endregion

        public static string getExceptionMsg()
        {
            // Usually empty after a successful operation, because most operations clear it first.
            // After a TestConnection whose fingerprint scan brought nothing usable, it holds the
            // original connection error again.
            return m_strExceptionMsg;
        }


        public static void setGiveUpSecurity(bool bGiveUpSecurity)
        {
            // Takes effect for SFTP host keys and FTPS TLS certificates in every session opened
            // afterwards.
            m_bGiveUpSecurity = bGiveUpSecurity;
        }

        public static void setCheckFormatFTPDIRECTORY(bool bCheckFormatFTPDIRECTORY)
        {
            // Switches the directory normalisation in checkFormatFTPDIRECTORY on or off for all
            // later calls.
            m_bCheckFormatFTPDIRECTORY = bCheckFormatFTPDIRECTORY;
        }

        public static void setRenameFile(bool bRenameFile)
        {
            // Affects Connect and SendFilesOnFTPServer only; the plain upload method always writes
            // directly to the final name.
            m_bRenameFile = bRenameFile;
        }

        public static void setCheckUpload(bool bCheckUpload)
        {
            // Also only used by Connect and SendFilesOnFTPServer. In Connect the check reuses the
            // open session; in SendFilesOnFTPServer it opens extra sessions.
            m_bCheckUpload = bCheckUpload;
        }


        /// <summary>
        /// Testet ob eine Verbindung möglich ist mit den angegebenen Parametern.
        /// </summary>
        /// <returns></returns>
        public static bool TestConnection(string FTPSERVER,
            string FTPUSER,
            string FTPPASSWORD,
            int Port,
            bool Passiv,
            Protocol FTP_PROTOKOLL,
            FtpSecure FTP_SECURE,
            ref string HostKeyFingerprint,
            ref bool HostKeyFingerprintChanged,
            int TimeOut = 0,
            string strSshPrivateKeyPath = "")
        {
            // Opens a session with the stored fingerprint. If that fails on a secured connection,
            // it scans the server's current fingerprint and retries once with it. A successful
            // retry writes the new value back through HostKeyFingerprint and sets
            // HostKeyFingerprintChanged, so the caller can persist it. The flag is only ever set
            // to true here, so the caller has to initialise it.
            bool bok = false;
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {
                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, HostKeyFingerprint, strSshPrivateKeyPath);
                // getSession never throws; null means it failed and already stored, and possibly
                // showed, its message.
                bok = (mySession != null);

                if (!bok)
                {
                    // Plain FTP has no host key or certificate to mismatch, so a failed plain
                    // connection is final. Only SFTP and FTPS go on to the fingerprint scan.
                    if ((FTP_PROTOKOLL == Protocol.SFTP) || ((FTP_PROTOKOLL == Protocol.Ftp) && (FTP_SECURE != FtpSecure.None)))
                    {
                        bok = false;
                        mySession = null;

                        // aktuelle MsgBox sichern
                        string strErrorMsg = m_strExceptionMsg;
                        // scanFingerprint clears m_strExceptionMsg and may overwrite it. The first
                        // connection error is therefore kept in strErrorMsg and restored when the
                        // scan gives nothing new to try.
                        m_strExceptionMsg = string.Empty;

                        string strFingerprint = scanFingerprint(FTPSERVER, FTPUSER, FTPPASSWORD, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE);
                        // Retry only when the scan found a value that differs from the one already
                        // tried. Example: stored "X", scanned "Y" leads to a retry with "Y";
                        // scanned "X" or "" restores the first error instead. On a failed retry,
                        // m_strExceptionMsg holds the retry's error.
                        if ((strFingerprint != string.Empty) && (strFingerprint != HostKeyFingerprint))
                        {
                            mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, strFingerprint, strSshPrivateKeyPath);
                            bok = (mySession != null);
                            if (bok)
                            {
                                // Written back only after the retry really opened, so a caller
                                // that saves HostKeyFingerprint never stores a value that could
                                // not connect.
                                HostKeyFingerprint = strFingerprint;
                                HostKeyFingerprintChanged = true;
                            }
                        }
                        else
                        {
                            // alte MsgBox wiederher
                            m_strExceptionMsg = strErrorMsg;
                        }
                    }
                }
            }

            catch (Exception e)
            {
                // getSession and scanFingerprint catch their own exceptions, so only failures
                // outside them, such as closing the session, end up here.
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
            }

            finally
            {
                // Runs on every path: the test never leaves a session open, and only whether
                // opening succeeded is reported.
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }

            return bok;
        }

        /// <summary>
        /// Überträgt eine auf dem lokalen PC vorhandene Datei auf einen FTP/SFTP-Server
        /// oder holt eine vom FTP/SFTP-Server auf den lokalen PC.
        /// </summary>
        /// <param name="DateiQuelle">Volle Pfadangabe zur Datei auf dem lokalen PC</param>
        /// <param name="DateiZiel">Gewünschter Ziel-Datein-Name auf dem FTP-Server bei Upload/Senden; sonst Holen vom FTP-Server,
        /// auch ohne Pfadangabe nur Dateiname muss sein, Zielverzeichnis ist der Parameter FTPSERVER_DIRECTORY</param>
        /// <param name="FTPSERVER">IP-Adresse des FTP-Servers</param>
        /// <param name="FTPUSER">FTP-User</param>
        /// <param name="FTPPASSWORD">FTP-Passwort</param>
        /// <param name="FTPSERVER_DIRECTORY">Druchwahl-Pfad auf dem FTP-Server</param>
        /// <param name="iPort">Port</param>
        /// <param name="bPassiv">Passiver Modus?</param>
        /// <param name="bSenden">Dateiübertragung in welche Richtung?</param>
        /// <param name="bLoeschen">Datei remote loeschen</param>
        /// <param name="FTP_SECURE">FTPS-Authentifizierungsmodus</param>
        /// <returns>True = Aktion erfolgreich, False = Aktion fehlerhaft</returns>
        public static bool Connect(string DateiQuelle,
                                    string DateiZiel,
                                    string FTPSERVER,
                                    string FTPUSER,
                                    string FTPPASSWORD,
                                    string FTPSERVER_DIRECTORY = "./",
                                    int iPort = 21,
                                    bool bPassiv = false,
                                    bool bSenden = true,
                                    bool bLoeschen = false,
                                    Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                    FtpSecure FTP_SECURE = FtpSecure.None,
                                    int TimeOut = 0,
                                    string HostKeyFingerprint = "",
                                    bool bPreserveTimestamp = false,
                                    string strSshPrivateKeyPath = ""
            )
        {

            // Single entry point for both directions. With bSenden, local DateiQuelle is uploaded
            // to FTPSERVER_DIRECTORY + DateiZiel; otherwise remote FTPSERVER_DIRECTORY +
            // DateiQuelle is downloaded to local DateiZiel. bLoeschen is passed to WinSCP as the
            // remove flag, so the source side is deleted after a successful transfer.
            WinSCP.Session mySession = null;


            m_strExceptionMsg = string.Empty;

            // Stays false unless the upload branch sets it; it is also the result when getSession
            // returns null.
            bool bUploadok = false;

            try
            {

                // Normalised before use, so the string concatenations below form valid remote
                // paths. Example: "out" becomes "./out/", and the upload target is then "./out/" +
                // "a.txt".
                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER,
                                        FTPUSER,
                                        FTPPASSWORD,
                                        FTP_PROTOKOLL,
                                        iPort,
                                        bPassiv,
                                        FTP_SECURE,
                                        TimeOut,
                                        HostKeyFingerprint,
                                        strSshPrivateKeyPath);

                // A null session means getSession already reported the error; control then falls
                // through to the final return with bUploadok still false.
                if (mySession != null)
                {

                    string strError;

                    if (bSenden) // HIN-SENDEN
                    {
                        string DATEIZIEL_TMP = DateiZiel;

                        int iPosName = -1;
                        // Only the text after the last dot is swapped. Examples: "data.csv"
                        // becomes "data.tmp", "a.b.xml" becomes "a.b.tmp", and a name without a
                        // dot is uploaded under its final name unchanged.
                        if (m_bRenameFile)
                        {
                            iPosName = DATEIZIEL_TMP.LastIndexOf(".");

                            if (iPosName > -1)
                            {
                                DATEIZIEL_TMP = DATEIZIEL_TMP.Substring(0, iPosName) + ".tmp";
                            }
                        }

                        // The local length is read before the upload because bLoeschen can delete
                        // the local source during it. It is -1 when checking is off or the file
                        // does not exist locally.
                        long lQuellLaenge = (m_bCheckUpload && File.Exists(DateiQuelle)) ? new FileInfo(DateiQuelle).Length : -1;
                        // upload catches its own errors and returns false; strError only receives
                        // text when the result reports failures without an exception.
                        bUploadok = upload(mySession, DateiQuelle, FTPSERVER_DIRECTORY + DATEIZIEL_TMP, out strError, bLoeschen, bPreserveTimestamp);

                        if (bUploadok && m_bCheckUpload)
                        {
                            // The check reuses the already open session. Existence is tested
                            // first, then the remote size. Example: a local length of 1024 against
                            // a remote 1024 passes, while 1024 against 512 makes the upload count
                            // as failed.
                            bUploadok = mySession.FileExists(FTPSERVER_DIRECTORY + DATEIZIEL_TMP);
                            if (bUploadok)
                            {
                                // Dateigröße entspricht der ausgefüllten Datei
                                long lFileSize = mySession.GetFileInfo(FTPSERVER_DIRECTORY + DATEIZIEL_TMP).Length;
                                bUploadok = (lFileSize == lQuellLaenge);
                            }
                        }

                        // The move runs only after success, so a failed or rejected upload stays
                        // on the server under its temporary ".tmp" name and the final name is not
                        // touched.
                        if (bUploadok && m_bRenameFile)
                        {
                            mySession.MoveFile(FTPSERVER_DIRECTORY + DATEIZIEL_TMP, FTPSERVER_DIRECTORY + DateiZiel);
                        }
                        // Returning from inside try still runs the finally block, so the session
                        // is closed after the result is computed.
                        return bUploadok;
                    }
                    else // ZUM-EINLESEN
                    {
                        // In this direction DateiQuelle is the remote name relative to the
                        // directory and DateiZiel the local path. Temp naming and the upload check
                        // do not apply.
                        return download(mySession, FTPSERVER_DIRECTORY + DateiQuelle, DateiZiel, bLoeschen, bPreserveTimestamp);
                    }
                }
            }
            catch (Exception e)
            {
                // Exceptions from the .tmp move or from the check calls land here, so a file that
                // was uploaded but could not be renamed still gives false.
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
            // Reached only when getSession returned null, because both branches above return
            // directly.
            return bUploadok;
        }


        /// <summary>
        /// Holt die Datei vom FTP-Server auf den lokalen PC
        /// </summary>
        /// <param name="session"></param>
        /// <param name="source">Quell-Datei (die vom FTP-Server</param>
        /// <param name="destination">Ziel auf lokalem PC</param>
        /// <returns></returns>
        static bool download(WinSCP.Session session, string source, string destination, bool bLoeschen = false, bool bPreserveTimestamp = false)
        {
            TransferOperationResult transferResult = null;

            // Convenience overload for callers that don't need the per-file transfer list; the
            // result object is discarded after the call.
            return download(ref transferResult, session, source, destination, bLoeschen, bPreserveTimestamp);
        }


        /// <summary>
        /// Holt die Datei vom FTP/SFTP-Server auf den lokalen PC
        /// </summary>
        /// <param name="session"></param>
        /// <param name="source">Quell-Datei (die vom FTP-Server</param>
        /// <param name="destination">Ziel auf lokalem PC</param>
        /// <returns></returns>
        static bool download(ref TransferOperationResult transferResult, WinSCP.Session session, string source, string destination, bool bLoeschen = false, bool bPreserveTimestamp = false)
        {

            try
            {
                TransferOptions transferOptions = new TransferOptions();
                transferOptions.TransferMode = WinSCP.TransferMode.Binary;
                // Binary mode transfers bytes unchanged, so remote and local sizes stay
                // comparable. PreserveTimestamp copies the source's modification time to the
                // downloaded file.
                transferOptions.PreserveTimestamp = bPreserveTimestamp;


                //. Download files
                transferResult = session.GetFiles(source, destination, bLoeschen, transferOptions);
                // Throw on any error
                transferResult.Check();


                // transferResult reaches the caller through ref before Check() runs. So even when
                // Check throws, GetFilesFromFTPServer can still list the transfers that were
                // recorded. On the normal path Check has already confirmed success.
                return transferResult.IsSuccess;
            }
            catch (Exception e)
            {
                // Errors are handled here and never thrown to the public wrappers; the session
                // stays owned and closed by the caller.
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
        }

        /// <summary>
        /// Fügt (die komplette) lokale Datei in den FTP-Server an steht destination
        /// ein (wichtige Info: ohne & vor quelle fügt er nur an)
        /// </summary>
        /// <param name="session"></param>
        /// <param name="source">Datei auf lokalem PC mit gesamtem Pfad</param>
        /// <param name="destination">Ziel auf dem FTP-Server im FTP-Server Datei-System mit dem gesamtem Pfad</param>
        /// <returns></returns>
        static bool upload(WinSCP.Session session, string source, string destination, out string Error, bool bLoeschen = false, bool bPreserveTimestamp = false)
        {
            // Error starts empty and is filled from the result's Failures only on a failure that
            // did not throw; exceptions go to m_strExceptionMsg instead.
            Error = "";
            try
            {
                TransferOptions transferOptions = new TransferOptions();
                transferOptions.TransferMode = WinSCP.TransferMode.Binary;
                // Binary mode is used, as for downloads; with bPreserveTimestamp the remote file
                // gets the local modification time.
                transferOptions.PreserveTimestamp = bPreserveTimestamp;

                // We expect the file to already exist
                // so to avoid permission errors caused by attempts
                // to change file permissions (what we cannot do),
                // we suppress setting permissions.
                transferOptions.FilePermissions = null;

                //Upload files File
                TransferOperationResult transferResult;
                // Puts the local source at the full remote destination path. With bLoeschen the
                // local file is deleted after a successful upload, which is why Connect reads its
                // size first.
                transferResult = session.PutFiles(source, destination, bLoeschen, transferOptions);
                // Throw on any error
                transferResult.Check();


                if (transferResult.IsSuccess)
                {
                    return true;
                }
                else
                {
                    Error = transferResult.Failures.ToString();
                    return false;
                }

            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
        }


        static WinSCP.Session getSession(string FTPSERVER, string FTPUSER, string FTPPASSWORD, Protocol FTP_PROTOKOLL, int iPort, bool bPassiv, FtpSecure FTP_SECURE, int timeOut, string HostKeyFingerprint = "", string strSshPrivateKeyPath = "")
        {
            // Central connection factory used by every remote operation. It maps the local enums
            // to WinSCP's, builds SessionOptions, applies host-key or certificate settings,
            // chooses the WinSCP executable and opens the connection. It returns an open session
            // the caller must close and dispose, or null after storing and optionally showing the
            // error.
            WinSCP.Protocol Protokoll;
            WinSCP.Session mySession = null;

            // Cleared here too, so an earlier message in the calling method is replaced once a new
            // session is attempted; TestConnection relies on this for its retry.
            m_strExceptionMsg = string.Empty;

            try
            {

                // Everything except SFTP, including both FTPS kinds, uses WinSCP's Ftp protocol;
                // the encryption is chosen separately below.
                if (FTP_PROTOKOLL == Protocol.SFTP)
                {
                    Protokoll = WinSCP.Protocol.Sftp;
                }
                else
                {
                    Protokoll = WinSCP.Protocol.Ftp;
                }

                WinSCP.FtpSecure ftpSecure;
                // One-to-one translation of the local FtpSecure into WinSCP's enum. An unexpected
                // value falls back to unencrypted None.
                switch (FTP_SECURE)
                {
                    case FtpSecure.None:
                        ftpSecure = WinSCP.FtpSecure.None;
                        break;
                    case FtpSecure.Explicit:
                        ftpSecure = WinSCP.FtpSecure.Explicit;
                        break;
                    case FtpSecure.Implicit:
                        ftpSecure = WinSCP.FtpSecure.Implicit;
                        break;
                    default:
                        ftpSecure = WinSCP.FtpSecure.None;
                        break;
                }

                // A port of 0 or less selects the standard port, e.g. Ftp with Implicit and iPort
                // 0 gives 990. A timeOut of 0 or less selects m_iTimeout, which is 60000 ms.
                SessionOptions mySessionOptions = new SessionOptions
                {
                    FtpSecure = ftpSecure,
                    HostName = FTPSERVER,
                    Password = FTPPASSWORD,
                    PortNumber = iPort > 0 ? iPort : getStandardPort(FTP_PROTOKOLL, FTP_SECURE),
                    Protocol = Protokoll,
                    TimeoutInMilliseconds = (timeOut > 0 ? timeOut : m_iTimeout),
                    UserName = FTPUSER
                };

                // Passive mode lets the client open the data connection to the server; active mode
                // has the server connect back to the client.
                if (bPassiv)
                {
                    mySessionOptions.FtpMode = WinSCP.FtpMode.Passive;
                }
                else
                {
                    mySessionOptions.FtpMode = WinSCP.FtpMode.Active;
                }



                // Only the connection kind in use gets its security settings; plain FTP gets none
                // of them.
                switch (mySessionOptions.Protocol)
                {
                    case WinSCP.Protocol.Sftp:
                        // An empty fingerprint leaves SshHostKeyFingerprint unset. A value without
                        // a space gets the key type prefixed, e.g. "xyz=" becomes "ssh-rsa xyz=",
                        // while a value that already contains type and fingerprint separated by a
                        // space is used as given.
                        if (HostKeyFingerprint != string.Empty)
                        {
                            // mindestens die Version z.B. "ssh-rsa" ist erforderlich, sonst kommt der ältere Algo zum Einsatz (SHA-1)
                            if (HostKeyFingerprint.Contains(" "))
                                mySessionOptions.SshHostKeyFingerprint = HostKeyFingerprint;
                            else
                                mySessionOptions.SshHostKeyFingerprint = "ssh-rsa " + HostKeyFingerprint;
                        }
                        // Check makes WinSCP verify the host key against the configured
                        // fingerprint; the other policy accepts whatever key the server presents.
                        if (m_bGiveUpSecurity)
                        {
                            mySessionOptions.SshHostKeyPolicy = SshHostKeyPolicy.GiveUpSecurityAndAcceptAny;
                        }
                        else
                        {
                            mySessionOptions.SshHostKeyPolicy = SshHostKeyPolicy.Check;
                        }

                        // Only for SFTP: a non-empty key path sets key file authentication and the
                        // raw AgentFwd setting together. An empty path leaves both untouched, and
                        // the password set above is always passed along.
                        if (strSshPrivateKeyPath != "")
                        {
                            mySessionOptions.AddRawSettings("AgentFwd", "1");//enable agent forwarding
                            mySessionOptions.SshPrivateKeyPath = strSshPrivateKeyPath;
                        }
                        break;

                    case WinSCP.Protocol.Ftp:
                        // Both TLS modes get identical treatment. Plain FTP (FtpSecure.None)
                        // matches no case of the inner switch, so no certificate settings are
                        // applied.
                        switch (mySessionOptions.FtpSecure)
                        {
                            case WinSCP.FtpSecure.Implicit:
                                mySessionOptions.GiveUpSecurityAndAcceptAnyTlsHostCertificate = m_bGiveUpSecurity;

                                if (HostKeyFingerprint != string.Empty)
                                {
                                    // Unlike the SFTP branch, the TLS certificate fingerprint is
                                    // passed exactly as given, without a type prefix.
                                    mySessionOptions.TlsHostCertificateFingerprint = HostKeyFingerprint;
                                }
                                break;
                            case WinSCP.FtpSecure.Explicit:

                                mySessionOptions.GiveUpSecurityAndAcceptAnyTlsHostCertificate = m_bGiveUpSecurity;
                                if (HostKeyFingerprint != (string.Empty))
                                {
                                    mySessionOptions.TlsHostCertificateFingerprint = HostKeyFingerprint;
                                }

                                break;
                        }

                        break;
                }


                // The progress handler is attached before Open, so it is in place for every
                // transfer run on this session.
                mySession = new WinSCP.Session();
                if (m_bReportProgressActive)
                {
                    mySession.FileTransferProgress += SessionFileTransferProgress;
                }


                // The executable path is set before Open, which starts that program; a wrong path
                // makes Open throw, and the method returns null.
                if (m_strExecutablePath != string.Empty)
                {
                    mySession.ExecutablePath = m_strExecutablePath + "WINSCP.EXE";
                }
                else
                {
                    // Fallback location built from DBCode.GetSCHUH() plus a fixed
                    // "DLL\\WINSCP.EXE" sub-path.
                    mySession.ExecutablePath = DBCode.GetSCHUH() + "DLL\\WINSCP.EXE";
                }

                //.. Connect
                mySession.Open(mySessionOptions);

                // The caller now owns the open session and closes and disposes it in its own
                // finally block.
                return mySession;
            }
            catch (Exception e)
            {
                // Any failure, including a rejected host key or certificate, ends here with null
                // and the stored message; TestConnection uses exactly this null to start its
                // fingerprint scan.
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return null;
            }
        }



        /// <summary>
        /// Verschieben einer Datei von einem zum anderen Ort in der FTP-Struktur.
        /// </summary>
        /// <param name="oldFileName">Alter Dateiname (hinter FTPSERVER_DIRECTORY)</param>
        /// <param name="newFileName">Neuer Datei-Name, hinter FTPSERVER_DIRECTORY</param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_SECURE"></param>
        /// <returns></returns>
        public static bool move(string oldFileName,
                                string newFileName,
                                string FTPSERVER,
                                string FTPUSER,
                                string FTPPASSWORD,
                                string FTPSERVER_DIRECTORY = "./",
                                int Port = 21,
                                bool Passiv = false,
                                Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                FtpSecure FTP_SECURE = FtpSecure.None,
                                int TimeOut = 0,
                                string HostKeyFingerprint = "",
                                bool bPreserveTimestamp = false,
                                string strSshPrivateKeyPath = "")
        {
            // Renames or moves a file inside FTPSERVER_DIRECTORY on the server. Both names are
            // relative to the normalised directory. Example: "a.tmp" and "a.txt" with "out" give
            // "./out/a.tmp" moved to "./out/a.txt". newFileName may contain a sub-path, which
            // moves the file below the same directory.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                // Both full paths are built from the same normalised directory, so a move to
                // another top-level folder has to be expressed through newFileName.
                string curFileFull = FTPSERVER_DIRECTORY + oldFileName;
                string newFileFull = FTPSERVER_DIRECTORY + newFileName;

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, HostKeyFingerprint, strSshPrivateKeyPath);

                // getSession has already stored its own message, so the method simply reports
                // false.
                if (mySession == null)
                {
                    return false;
                }

                TransferOptions transferOptions = new TransferOptions();
                transferOptions.TransferMode = WinSCP.TransferMode.Binary;
                transferOptions.PreserveTimestamp = bPreserveTimestamp;

                // We expect the file to already exist
                // so to avoid permission errors caused by attempts
                // to change file permissions (what we cannot do),
                // we suppress setting permissions.
                transferOptions.FilePermissions = null;



                // MoveFile signals failure by throwing, so reaching the next line means the server
                // accepted the move.
                mySession.MoveFile(curFileFull, newFileFull);


                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        public static bool rename(string currentFileNameAndPath,
                                string newFileName,
                                string FTPSERVER,
                                string FTPUSER,
                                string FTPPASSWORD,
                                int Port = 21,
                                bool Passiv = false,
                                Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                FtpSecure FTP_SECURE = FtpSecure.None,
                                int TimeOut = 0,
                                string FTP_HostKeyFingerprint = "",
                                bool bPreserveTimestamp = false)
        {
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                // Splits a full remote path at '/' into folder and file name and delegates to
                // move. Example: "./out/a.tmp" gives [".", "out", "a.tmp"], so pfad is "./out/"
                // and filename is "a.tmp".
                string[] arrInfo = currentFileNameAndPath.Split('/');
                string pfad = "";
                string filename = "";
                // The leading "/" is added separately because splitting drops the separator in
                // front of the first element.
                if (currentFileNameAndPath.StartsWith("/"))
                {
                    pfad += "/";
                }
                // Every element except the last is joined back with "/" into the folder; the last
                // element becomes the file name. A path without "/" gives an empty folder, which
                // move normalises to "./".
                for (int i = 0; i < arrInfo.Count(); i++)
                {
                    if (i < (arrInfo.Count() - 1))
                    {
                        pfad += arrInfo[i] + "/";
                    }
                    else
                    {
                        filename = arrInfo[i];
                    }
                }

                // move opens its own session and uses the same connection parameters; newFileName
                // is interpreted relative to the extracted folder.
                return move(filename, newFileName, FTPSERVER, FTPUSER, FTPPASSWORD, pfad, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, bPreserveTimestamp);
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }



        /// <summary>
        /// Überträgt die im Parameter angegebene Datei auf den FTP-Server.
        /// DateiQuelle wird vom FTP-Server unter DateiZiel gespeichert.
        /// </summary>
        /// <param name="DateiQuelle"></param>
        /// <param name="DateiZiel"></param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Loeschen"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_SECURE"></param>
        /// <returns></returns>
        public static bool upload(string DateiQuelle, string DateiZiel, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", bool Loeschen = false, int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", bool bPreserveTimestamp = false, string strSshPrivateKeyPath = "")
        {
            // Single-file upload on its own session, without the temp-name and verification steps
            // that Connect and SendFilesOnFTPServer add; DateiZiel is appended to the normalised
            // directory.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                TransferOptions transferOptions = new TransferOptions();
                transferOptions.TransferMode = WinSCP.TransferMode.Binary;
                transferOptions.PreserveTimestamp = bPreserveTimestamp;

                // We expect the file to already exist
                // so to avoid permission errors caused by attempts
                // to change file permissions (what we cannot do),
                // we suppress setting permissions.
                transferOptions.FilePermissions = null;



                TransferOperationResult transferResult;
                // Loeschen deletes the local source after a successful upload.
                transferResult = mySession.PutFiles(DateiQuelle, FTPSERVER_DIRECTORY + DateiZiel, Loeschen, transferOptions);
                // Throw on any error
                transferResult.Check();


                // The result reports false only if IsSuccess is false without Check() having
                // thrown; other failures go through catch.
                if (transferResult.IsSuccess)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        /// <summary>
        /// Holt die im Parameter angegebene Datei vom FTP-Server runter.
        /// DateiQuelle wird vom FTP-Server geholt, und als DateiZiel lokal gespeichert.
        /// </summary>
        /// <param name="DateiQuelle"></param>
        /// <param name="DateiZiel"></param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Loeschen"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <returns></returns>
        public static bool download(string DateiQuelle, string DateiZiel, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", bool Loeschen = false, int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", bool bPreserveTimestamp = false, string strSshPrivateKeyPath = "")
        {
            // Counterpart of the public upload: remote FTPSERVER_DIRECTORY + DateiQuelle is
            // fetched to local DateiZiel on its own session, and Loeschen removes the remote file
            // afterwards.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                TransferOptions transferOptions = new TransferOptions();
                transferOptions.TransferMode = WinSCP.TransferMode.Binary;

                transferOptions.PreserveTimestamp = bPreserveTimestamp;


                TransferOperationResult transferResult;
                // The remote path is directory plus name, while DateiZiel is used as the local
                // target exactly as given.
                transferResult = mySession.GetFiles(FTPSERVER_DIRECTORY + DateiQuelle, DateiZiel, Loeschen, transferOptions);
                // Throw on any error
                transferResult.Check();


                if (transferResult.IsSuccess)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }



        /// <summary>
        /// Liefert die Informationen zu den Dateien im FTPSERVER_DIRECTORY auf dem FTP-Server.
        /// </summary>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_SECURE">FTPS Security Authentifizierungsmodus</param>
        /// <returns></returns>
        public static List<AI_RemoteFileInfo> getRemoteFilesInfo(string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "")
        {
            // Convenience overload that drops the success flag. On failure the list is empty
            // rather than null, so an empty result can mean either no files or an error, which
            // getExceptionMsg distinguishes.
            List<AI_RemoteFileInfo> listRemoteFileInfo;

            getRemoteFilesInfo(out listRemoteFileInfo, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);

            return listRemoteFileInfo;
        }
        public static bool getRemoteFilesInfo(out List<AI_RemoteFileInfo> listRemoteFileInfo, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", string strSshPrivateKeyPath = "")
        {
            // Allocated before anything can fail, so the out list is never null, even when the
            // connection does not open.
            listRemoteFileInfo = new List<AI_RemoteFileInfo>();
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                // Lists only the top level of the directory; no recursion happens here.
                RemoteDirectoryInfo dirList1 = mySession.ListDirectory(FTPSERVER_DIRECTORY);
                if (dirList1 != null)
                {
                    if (dirList1.Files != null)
                    {
                        foreach (RemoteFileInfo fileInfo in dirList1.Files)
                        {
                            // Every entry flagged IsDirectory is skipped, so only files are
                            // converted and returned.
                            if (!fileInfo.IsDirectory)
                            {
                                listRemoteFileInfo.Add(ToAI_RemoteFileInfo(fileInfo));
                            }
                        }
                    }
                }

                // True means the listing ran; an empty directory also returns true with an empty
                // list.
                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        public static List<string> getRemoteFiles(string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", string FTP_FILEMASK = "", bool bFullName = false)
        {
            // Same pattern as getRemoteFilesInfo: the bool result is discarded and the list comes
            // back empty on failure.
            List<string> listRemoteFiles;

            getRemoteFiles(out listRemoteFiles, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, FTP_FILEMASK, bFullName);

            return listRemoteFiles;
        }

        public static bool getRemoteFiles(out List<string> listRemoteFiles, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", string FTP_FILEMASK = "", bool bFullName = false, string strSshPrivateKeyPath = "")
        {
            // Created up front, so callers always get a list, even on failure.
            listRemoteFiles = new List<string>();
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }


                // EnumerationOptions.None - Retrieve just this directory.

                if (FTP_FILEMASK == string.Empty)
                {
                    // Without a mask the whole directory is listed. bFullName chooses between the
                    // entry's full server path and the bare name, e.g. the full path ending in
                    // "/out/a.txt" or just "a.txt".
                    RemoteDirectoryInfo dirList = mySession.ListDirectory(FTPSERVER_DIRECTORY);
                    if (dirList != null)
                    {
                        if (dirList.Files != null)
                        {
                            foreach (RemoteFileInfo fileInfo in dirList.Files)
                            {
                                if (!fileInfo.IsDirectory)
                                {
                                    if (bFullName)
                                    {
                                        listRemoteFiles.Add(fileInfo.FullName);
                                    }
                                    else
                                    {
                                        listRemoteFiles.Add(fileInfo.Name);
                                    }
                                }
                            }
                        }
                    }
                }
                else
                {
                    // With a mask, EnumerateRemoteFiles filters this directory only, because
                    // EnumerationOptions.None means no recursion. The enumeration is lazy and runs
                    // inside the inner try, so an exception while iterating is caught by the empty
                    // handler and the method still returns true with the entries collected up to
                    // that point.
                    IEnumerable<WinSCP.RemoteFileInfo> fileInfos =
                        mySession.EnumerateRemoteFiles(FTPSERVER_DIRECTORY, FTP_FILEMASK, WinSCP.EnumerationOptions.None);

                    try
                    {
                        foreach (WinSCP.RemoteFileInfo fileInfo in fileInfos)
                        {
                            if (!fileInfo.IsDirectory)
                            {
                                if (bFullName)
                                {
                                    listRemoteFiles.Add(fileInfo.FullName);
                                }
                                else
                                {
                                    listRemoteFiles.Add(fileInfo.Name);
                                }
                            }
                        }
                    }
                    catch
                    {
                    }
                }

                // Reached for both branches; a connection failure has already returned false
                // above.
                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }

        public static List<AI_RemoteFileInfo> getRemoteFileListRecursiv(string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", string FTP_FILEMASK = "", bool mitDirectories = false, int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "")
        {
            // Convenience overload returning only the list, which is empty on failure.
            List<AI_RemoteFileInfo> listRemoteFilesInfo;

            getRemoteFileListRecursiv(out listRemoteFilesInfo, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, FTP_FILEMASK, mitDirectories, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);

            return listRemoteFilesInfo;
        }

        public static bool getRemoteFileListRecursiv(out List<AI_RemoteFileInfo> listRemoteFilesInfo, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", string FTP_FILEMASK = "", bool mitDirectories = false, int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", string strSshPrivateKeyPath = "")
        {
            // Allocated first, so on failure callers get an empty list (or the entries collected
            // before the error) rather than null.
            listRemoteFilesInfo = new List<AI_RemoteFileInfo>();
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);


                if (mySession == null)
                {
                    return false;
                }

                IEnumerable<WinSCP.RemoteFileInfo> fileInfos;
                // AllDirectories walks the whole tree below the directory, and MatchDirectories
                // lets the mask match folder names as well. An empty mask is passed as null, and
                // no mask filter is applied.
                if (FTP_FILEMASK != "")
                {
                    fileInfos = mySession.EnumerateRemoteFiles(FTPSERVER_DIRECTORY, FTP_FILEMASK, (WinSCP.EnumerationOptions.AllDirectories | WinSCP.EnumerationOptions.MatchDirectories));
                }
                else
                {
                    fileInfos = mySession.EnumerateRemoteFiles(FTPSERVER_DIRECTORY, null, (WinSCP.EnumerationOptions.AllDirectories | WinSCP.EnumerationOptions.MatchDirectories));
                }

                // The enumeration is lazy and runs outside any inner try, so an error in the
                // middle of the walk ends in catch with false, while the out list keeps the
                // entries added so far.
                foreach (WinSCP.RemoteFileInfo fileInfo in fileInfos)
                {
                    // The non-short-circuit | gives the same result as || here: files always pass,
                    // and directories pass only when mitDirectories is true.
                    if ((!(fileInfo.IsDirectory)) | mitDirectories)
                    {
                        listRemoteFilesInfo.Add(ToAI_RemoteFileInfo(fileInfo));
                    }
                }
                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        public static List<string> getRemoteFolders(string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "")
        {
            // Convenience overload returning only the folder names; on failure the list is empty.
            List<string> listRemoteFolders;

            getRemoteFolders(out listRemoteFolders, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);

            return listRemoteFolders;
        }

        public static bool getRemoteFolders(out List<string> listRemoteFolders, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY = "./", int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string FTP_HostKeyFingerprint = "", string strSshPrivateKeyPath = "")
        {
            listRemoteFolders = new List<string>();
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                // Only the direct subfolders of one level are returned, as bare names without
                // path.
                RemoteDirectoryInfo dirList = mySession.ListDirectory(FTPSERVER_DIRECTORY);
                if (dirList != null)
                {
                    if (dirList.Files != null)
                    {
                        foreach (RemoteFileInfo fileInfo in dirList.Files)
                        {
                            // Every entry flagged as a directory is added, which includes the
                            // parent-directory entry ".." when ListDirectory returns it.
                            if (fileInfo.IsDirectory)
                            {
                                listRemoteFolders.Add(fileInfo.Name);
                            }
                        }
                    }
                }
                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        /// <summary>
        /// Senden von Dateien auf den FTP-Server, die die Dateiquellen mit vollem Pfad
        /// in DateiQuellen stehen haben (ACHTUNG: Pfad auch mit im Dateinamen),
        /// wobei die neuen Dateinamen als DateiZiele angegeben werden müssen.
        /// </summary>
        /// <param name="DateiQuellen"></param>
        /// <param name="DateiZiele"></param>
        /// <param name="Fehler"></param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <returns></returns>
        public static bool SendFilesOnFTPServer(ref string[] DateiQuellen,
                                                ref string[] DateiZiele,
                                                out string[] Fehler,
                                                string FTPSERVER,
                                                string FTPUSER,
                                                string FTPPASSWORD,
                                                string FTPSERVER_DIRECTORY,
                                                int Port = 21,
                                                bool Passiv = false,
                                                bool Direct = false,
                                                Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                                FtpSecure FTP_SECURE = FtpSecure.None,
                                                int TimeOut = 0,
                                                string FTP_HostKeyFingerprint = "",
                                                bool bPreserveTimestamp = false,
                                                string strSshPrivateKeyPath = "")
        {

            // Uploads DateiQuellen[i] to FTPSERVER_DIRECTORY + DateiZiele[i] over one shared
            // session. The arrays are paired by index, so DateiZiele needs at least as many
            // entries as DateiQuellen. Temp naming and verification follow the static flags as in
            // Connect, but the existence check, size query and rename each open an extra session
            // through the public helpers.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            Fehler = new string[1];
            string strError;

            // Per-file problems are gathered here and decide the result: any entry makes the
            // method return false, but processing continues with the next file.
            List<string> lStrFehler = new List<string>();

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                // No file is tried when the shared session cannot be opened; getSession has
                // already stored the message.
                if (mySession == null)
                {
                    return false;
                }

                for (int i = 0; i < DateiQuellen.Count(); i++)
                {
                    string DateiZielTmp = DateiZiele[i];

                    int iPosName = -1;
                    if (m_bRenameFile)
                    {
                        // Same temp naming as in Connect, e.g. "report.xml" is uploaded as
                        // "report.tmp" and renamed later.
                        iPosName = DateiZielTmp.LastIndexOf(".");

                        if (iPosName > -1)
                        {
                            DateiZielTmp = DateiZielTmp.Substring(0, iPosName) + ".tmp";
                        }
                    }

                    // The remove flag is fixed to false here, so local sources are always kept,
                    // whatever the caller's other settings are.
                    bool bSenden = upload(mySession,
                                            DateiQuellen[i],
                                            FTPSERVER_DIRECTORY + DateiZielTmp,
                                            out strError,
                                            false,
                                            bPreserveTimestamp);

                    if (bSenden && m_bCheckUpload)
                    {
                        // FileExists gets the temp name plus the normalised directory and opens
                        // its own session; it returns false on a missing file and on a connection
                        // error alike.
                        bSenden = FileExists(DateiZielTmp, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, "");
                        if (bSenden)
                        {
                            // Dateigröße entspricht der ausgefüllten Datei
                            long lFileSize = getFileSize(DateiZielTmp, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);
                            // The local size can be read after the upload because the sources are
                            // never deleted in this method. getFileSize returns -1 on failure,
                            // which never equals a real length, so the comparison then fails.
                            FileInfo fi = new FileInfo(DateiQuellen[i]);
                            bSenden = (lFileSize == fi.Length);
                        }
                    }


                    if (!bSenden)
                    {
                        // strError holds the upload's Failures text, or stays empty when the
                        // failure came from an exception or from the check.
                        lStrFehler.Add(strError);
                    }
                    else
                    {
                        if (m_bRenameFile)
                        {
                            // rename receives the full temp path and the final name, e.g.
                            // "./out/report.tmp" and "report.xml", and moves within the same
                            // folder on yet another session; its message is collected on failure.
                            if (!rename(FTPSERVER_DIRECTORY + DateiZielTmp, DateiZiele[i], FTPSERVER, FTPUSER, FTPPASSWORD, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, bPreserveTimestamp))
                            {
                                lStrFehler.Add(m_strExceptionMsg);
                            }
                        }
                    }
                }

                // True only when every file was uploaded, checked and renamed without any
                // collected entry.
                if (lStrFehler.Count() == 0)
                {
                    return true;
                }

                return false;
            }
            catch (Exception e)
            {
                // An exception here is only added to lStrFehler; it is neither stored in
                // m_strExceptionMsg nor shown.
                lStrFehler.Add(e.Message);

                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }

        /// <summary>
        /// Holt Dateien vom FTP-Server, die in DateiWildcard (mit Dateimaske) angegeben wurden.
        /// Alle werden in das angegebene Zielverzeichniss geladen, mit für lokal identischem Dateinamen wie auf dem Server.
        /// </summary>
        /// <param name="DateiWildcard"></param>
        /// <param name="ZielVerzeichniss"></param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Loeschen"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <returns>1 bei erfolgreicher Verbindung, sonst 0</returns>
        public static int GetFilesFromFTPServer(string DateiWildcard, string ZielVerzeichniss, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY, bool Loeschen, int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string HostKeyFingerprint = "", bool bPreserveTimestamp = false, string strSshPrivateKeyPath = "")
        {
            List<string> listOfFiles = null;

            // Overload that discards the list of fetched names and returns only 1 or 0.
            return GetFilesFromFTPServer(out listOfFiles, DateiWildcard, ZielVerzeichniss, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Loeschen, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, HostKeyFingerprint, bPreserveTimestamp, strSshPrivateKeyPath);
        }

        public static int GetFilesFromFTPServer(out List<string> listOfFiles, string DateiWildcard, string ZielVerzeichniss, string FTPSERVER, string FTPUSER, string FTPPASSWORD, string FTPSERVER_DIRECTORY, bool Loeschen, int Port = 21, bool Passiv = false, Protocol FTP_PROTOKOLL = Protocol.Ftp, FtpSecure FTP_SECURE = FtpSecure.None, int TimeOut = 0, string HostKeyFingerprint = "", bool bPreserveTimestamp = false, string strSshPrivateKeyPath = "")
        {

            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            // Created first, so the out list is never null, even when no session opens.
            listOfFiles = new List<string>();

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, HostKeyFingerprint, strSshPrivateKeyPath);

                // 0 means the session could not be opened; the download outcome itself is not part
                // of the 1/0 result.
                if (mySession == null)
                {
                    return 0;
                }


                TransferOperationResult transferResult = null;
                // The local target is Path.Combine(ZielVerzeichniss, DateiWildcard), e.g. "C:\\in"
                // and "*.csv" give "C:\\in\\*.csv", which WinSCP treats as the target folder with
                // each remote name kept. Loeschen removes the remote files after download.
                download(ref transferResult, mySession, FTPSERVER_DIRECTORY + DateiWildcard, Path.Combine(ZielVerzeichniss, DateiWildcard), Loeschen, bPreserveTimestamp);


                // transferResult stays null only when GetFiles itself threw. Otherwise each
                // recorded transfer adds its bare name, e.g. a remote "./in/a.csv" becomes
                // "a.csv".
                if (transferResult != null)
                {
                    if (transferResult.Transfers.Count > 0)
                    {
                        foreach (TransferEventArgs transferEvent in transferResult.Transfers)
                        {
                            listOfFiles.Add(Path.GetFileName(transferEvent.FileName));
                        }
                    }
                }
                // 1 signals that a session was opened and nothing threw in this method; the
                // download's own success is visible through listOfFiles and m_strExceptionMsg.
                return 1;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return 0;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }

        /// <summary>
        /// Löscht Datei auf dem FTP-Server.
        /// </summary>
        /// <param name="Dateiname">Dateiname auf dem FTP-Server im FTPSERVER_DIRECTORY, wobei auch Wildcards erlaubt sind</param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <returns></returns>
        public static bool LoescheDatei(string Dateiname,
                                        string FTPSERVER,
                                        string FTPUSER,
                                        string FTPPASSWORD,
                                        string FTPSERVER_DIRECTORY = "./",
                                        int Port = 21,
                                        bool Passiv = false,
                                        Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                        FtpSecure FTP_SECURE = FtpSecure.None,
                                        int TimeOut = 0,
                                        string FTP_HostKeyFingerprint = "",
                                        string strSshPrivateKeyPath = "")
        {

            // Removes FTPSERVER_DIRECTORY + Dateiname. The name may be a mask, e.g. "*.tmp", which
            // deletes every match in that directory.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;
            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                // Delete files
                RemovalOperationResult removalResult = mySession.RemoveFiles(FTPSERVER_DIRECTORY + Dateiname);
                // Throw on any error
                removalResult.Check();


                // Both Check() and the branch below turn a failure into an exception, so the
                // message ends up in catch and m_strExceptionMsg.
                if (removalResult.IsSuccess)
                {
                    return true;
                }
                else
                {
                    if (removalResult.Failures.Count > 0)
                    {
                        throw new Exception(removalResult.Failures[0].Message);
                    }
                    // Only a result that is unsuccessful yet lists no failure gets here, and it
                    // returns false without a message.
                    return false;
                }
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        public static AI_RemoteFileInfo getFileInfo(string fileName,
                                        string FTPSERVER,
                                        string FTPUSER,
                                        string FTPPASSWORD,
                                        string FTPSERVER_DIRECTORY = "./",
                                        int Port = 21,
                                        bool Passiv = false,
                                        Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                        FtpSecure FTP_SECURE = FtpSecure.None,
                                        int TimeOut = 0,
                                        string FTP_HostKeyFingerprint = "")
        {

            // Public wrapper that returns the copied AI_RemoteFileInfo, or null when connecting or
            // the lookup failed; getExceptionMsg tells the two apart.
            AI_RemoteFileInfo oAIRemoteFileInfo = null;

            WinSCP.RemoteFileInfo oWinSCPRemoteFileInfo;

            if (getFileInfo(out oWinSCPRemoteFileInfo, fileName, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint))
            {
                if (oWinSCPRemoteFileInfo != null)
                {
                    oAIRemoteFileInfo = ToAI_RemoteFileInfo(oWinSCPRemoteFileInfo);
                }
            }

            return oAIRemoteFileInfo;
        }

        /// <summary>
        /// Liefer Info zur existierenden Datei auf dem FTP-Server
        /// Achtung: FileInfo in der WinSCP.net-Programmierung scheint nicht korrekt zu funktionieren!
        /// Sporadischer Fehler.
        /// </summary>
        /// <param name="fileName">Dateiname auf dem FTP-Server im FTPSERVER_DIRECTORY</param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_SECURE"></param>
        /// <returns></returns>
        private static bool getFileInfo(out WinSCP.RemoteFileInfo oWinSCPRemoteFileInfo,
                                        string fileName,
                                        string FTPSERVER,
                                        string FTPUSER,
                                        string FTPPASSWORD,
                                        string FTPSERVER_DIRECTORY = "./",
                                        int Port = 21,
                                        bool Passiv = false,
                                        Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                        FtpSecure FTP_SECURE = FtpSecure.None,
                                        int TimeOut = 0,
                                        string FTP_HostKeyFingerprint = "",
                                        string strSshPrivateKeyPath = "")
        {
            // Looks up a single entry with GetFileInfo on its own session, and the out value stays
            // null on any failure. GetFileInfo throws for a missing path, so a missing file shows
            // up as false with its message stored.
            oWinSCPRemoteFileInfo = null;
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                // The path is the normalised directory plus fileName, e.g. "out" and "a.txt" give
                // "./out/a.txt".
                oWinSCPRemoteFileInfo = mySession.GetFileInfo(FTPSERVER_DIRECTORY + fileName);

                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        /// <summary>
        /// Liefer Zeit zur existierenden Datei auf dem FTP-Server
        /// </summary>
        /// <param name="fileName">Dateiname auf dem FTP-Server im FTPSERVER_DIRECTORY</param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_SECURE"></param>
        /// <returns></returns>
        public static string getFileCreatedDateTime(string fileName,
                                                    string FTPSERVER,
                                                    string FTPUSER,
                                                    string FTPPASSWORD,
                                                    string FTPSERVER_DIRECTORY = "./",
                                                    int Port = 21,
                                                    bool Passiv = false,
                                                    Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                                    FtpSecure FTP_SECURE = FtpSecure.None,
                                                    int TimeOut = 0,
                                                    string FTP_HostKeyFingerprint = "")
        {
            // Returns LastWriteTime formatted with DateTime.ToString() in the current thread
            // culture, or an empty string when connecting or the lookup fails.
            try
            {
                WinSCP.RemoteFileInfo oAIRemoteFileInfo;
                if (getFileInfo(out oAIRemoteFileInfo, fileName, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint))
                {
                    if (oAIRemoteFileInfo != null)
                    {
                        DateTime dt = oAIRemoteFileInfo.LastWriteTime; // hier funktioniert FileInfo ... vorher nicht
                        return dt.ToString();
                    }
                    else
                    {
                        return "";
                    }
                }
                else
                {
                    return "";
                }
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return "";
            }
        }


        /// <summary>
        /// Liefer Dateigroesse zur existierenden Datei auf dem FTP-Server
        /// </summary>
        /// <param name="fileName">Dateiname auf dem FTP-Server im FTPSERVER_DIRECTORY</param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_SECURE"></param>
        /// <returns></returns>
        public static long getFileSize(string fileName,
                                                    string FTPSERVER,
                                                    string FTPUSER,
                                                    string FTPPASSWORD,
                                                    string FTPSERVER_DIRECTORY = "./",
                                                    int Port = 21,
                                                    bool Passiv = false,
                                                    Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                                    FtpSecure FTP_SECURE = FtpSecure.None,
                                                    int TimeOut = 0,
                                                    string FTP_HostKeyFingerprint = "")
        {
            // Returns the remote length in bytes, or -1 when connecting or the lookup fails. -1
            // never matches a real length, so the size check in SendFilesOnFTPServer fails on
            // errors.
            try
            {

                WinSCP.RemoteFileInfo oAIRemoteFileInfo;
                if (getFileInfo(out oAIRemoteFileInfo, fileName, FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint))
                {
                    if (oAIRemoteFileInfo != null)
                    {
                        return oAIRemoteFileInfo.Length;
                    }
                    else
                    {
                        return -1;
                    }
                }
                else
                {
                    return -1;
                }
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return -1;
            }
        }


        /// <summary>
        /// Liefert die Einträge des Verzeichnisses FTPSERVER_DIRECTORY auf dem FTP-Server.
        /// </summary>
        public static RemoteFileInfoCollection directoryList(string FTPSERVER,
                                                            string FTPUSER,
                                                            string FTPPASSWORD,
                                                            string FTPSERVER_DIRECTORY = "./",
                                                            int Port = 21,
                                                            bool Passiv = false,
                                                            Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                                            FtpSecure FTP_SECURE = FtpSecure.None,
                                                            int TimeOut = 0,
                                                            string FTP_HostKeyFingerprint = "",
                                                            string strSshPrivateKeyPath = "")
        {
            List<string> FileInfo = new List<string>();

            WinSCP.Session mySession = null;


            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                // null is returned both for a failed connection and for a failed listing;
                // getExceptionMsg holds the reason.
                if (mySession == null)
                {
                    return null;
                }

                // Returns WinSCP's own collection, directory entries included. It is already fully
                // filled, so it stays usable after finally has closed the session.
                RemoteDirectoryInfo directory = mySession.ListDirectory(FTPSERVER_DIRECTORY);

                return directory.Files;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return null;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        public static List<string> directoryListSimple(string FTPSERVER,
                                                       string FTPUSER,
                                                       string FTPPASSWORD,
                                                       string FTPSERVER_DIRECTORY = "./",
                                                       int Port = 21,
                                                       bool Passiv = false,
                                                       Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                                       FtpSecure FTP_SECURE = FtpSecure.None,
                                                       int TimeOut = 0,
                                                       string FTP_HostKeyFingerprint = "")
        {
            // Builds on directoryList, so it opens a single session. A failed listing (null)
            // yields an empty list here, while an exception during the loop yields null.
            List<string> listSimple = new List<string>();

            try
            {
                RemoteFileInfoCollection rfi = directoryList(FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY,
                                                                Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);
                if (rfi != null)
                {
                    foreach (RemoteFileInfo fi in rfi)
                    {
                        if (!fi.IsDirectory)
                        {
                            listSimple.Add(fi.Name);
                        }
                    }
                }
                return listSimple;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return null;
            }
        }

        public static List<string> directoryListDetailed(string FTPSERVER,
                                                         string FTPUSER,
                                                         string FTPPASSWORD,
                                                         string FTPSERVER_DIRECTORY = "./",
                                                         int Port = 21,
                                                         bool Passiv = false,
                                                         Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                                         FtpSecure FTP_SECURE = FtpSecure.None,
                                                         int TimeOut = 0,
                                                         string FTP_HostKeyFingerprint = "")
        {
            List<string> listDetailed = new List<string>();

            try
            {
                // No SSH key path is passed along, so directoryList uses its default empty path.
                RemoteFileInfoCollection rfic = directoryList(FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY,
                                                                            Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);
                // Unlike directoryListSimple, a failed listing gives null here rather than an
                // empty list.
                if (rfic == null)
                {
                    return null;
                }
                foreach (RemoteFileInfo fi in rfic)
                {
                    if (!fi.IsDirectory)
                    {
                        // Joins permissions, owner, group, length, last write time and name with
                        // single spaces. Missing permissions become an empty first field, so such
                        // a line starts with a space.
                        listDetailed.Add((fi.FilePermissions == null ? "" : fi.FilePermissions.ToString()) + " " + fi.Owner + " " + fi.Group + " " + fi.Length + " " + fi.LastWriteTime + " " + fi.Name);
                    }
                }
                return listDetailed;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return null;
            }
        }



        /// <summary>
        /// creates a directory on the FTP-Server
        /// </summary>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <returns></returns>
        public static bool createDirectory(
            string FTPSERVER,
            string FTPUSER,
            string FTPPASSWORD,
            string FTPSERVER_DIRECTORY = "./",
            int Port = 21,
            bool Passiv = false,
            Protocol FTP_PROTOKOLL = Protocol.Ftp,
            FtpSecure FTP_SECURE = FtpSecure.None,
            int TimeOut = 0,
            string FTP_HostKeyFingerprint = "",
            string strSshPrivateKeyPath = "")
        {

            // Creates FTPSERVER_DIRECTORY itself after normalisation, e.g. "new" becomes "./new/".
            // A server-side error, such as a missing parent, ends in catch and returns false.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }


                mySession.CreateDirectory(FTPSERVER_DIRECTORY);
                return true;
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }

        /// <summary>
        /// Prüft, ob ein Verzeichniss auf dem FTPSERVER existiert,
        /// d.h.:
        /// - ob wir uns (neu) anmelden können
        /// - ob wir ein FTPSERVER_DIRECTORY anwählen können
        /// Es wird defacto nur getestet, ob eine FTP-Verbindung aufgebaut werden kann,
        /// plus FTPSERVER_DIRECTORY direkt nach dem Einloggen anzuwählen -> DirectoryExists
        /// </summary>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <returns></returns>
        public static bool DirectoryExists(string FTPSERVER,
                                            string FTPUSER,
                                            string FTPPASSWORD,
                                            string FTPSERVER_DIRECTORY = "./",
                                            int Port = 21,
                                            bool Passiv = false,
                                            Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                            FtpSecure FTP_SECURE = FtpSecure.None,
                                            int TimeOut = 0,
                                            string FTP_HostKeyFingerprint = "")
        {
            // Reuses FileExists with an empty name, so the checked path is the normalised
            // directory itself, e.g. "out" gives "./out/". A failed login also returns false.
            return FileExists("", FTPSERVER, FTPUSER, FTPPASSWORD, FTPSERVER_DIRECTORY, Port, Passiv, FTP_PROTOKOLL, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint);
        }


        /// <summary>
        /// Prüft, ob eine Datei auf dem FTPSERVER im FTPSERVERDIRECTORY existiert.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="FTPSERVER"></param>
        /// <param name="FTPUSER"></param>
        /// <param name="FTPPASSWORD"></param>
        /// <param name="FTPSERVER_DIRECTORY"></param>
        /// <param name="Port"></param>
        /// <param name="Passiv"></param>
        /// <param name="FTP_PROTOKOLL"></param>
        /// <param name="FTP_SECURE"></param>
        /// <param name="TimeOut"></param>
        /// <param name="FTP_HostKeyFingerprint"></param>
        /// <param name="strSshPrivateKeyPath"></param>
        /// <returns></returns>
        public static bool FileExists(string fileName,
                                        string FTPSERVER,
                                        string FTPUSER,
                                        string FTPPASSWORD,
                                        string FTPSERVER_DIRECTORY = "./",
                                        int Port = 21,
                                        bool Passiv = false,
                                        Protocol FTP_PROTOKOLL = Protocol.Ftp,
                                        FtpSecure FTP_SECURE = FtpSecure.None,
                                        int TimeOut = 0,
                                        string FTP_HostKeyFingerprint = "",
                                        string strSshPrivateKeyPath = "")
        {
            // Asks Session.FileExists for directory plus name, which is true for files and
            // directories alike. false covers both "not found" and any connection error;
            // getExceptionMsg is empty in the first case.
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                FTPSERVER_DIRECTORY = checkFormatFTPDIRECTORY(FTPSERVER_DIRECTORY);

                mySession = getSession(FTPSERVER, FTPUSER, FTPPASSWORD, FTP_PROTOKOLL, Port, Passiv, FTP_SECURE, TimeOut, FTP_HostKeyFingerprint, strSshPrivateKeyPath);

                if (mySession == null)
                {
                    return false;
                }

                // Check if file/directory exists
                return mySession.FileExists(FTPSERVER_DIRECTORY + fileName);
            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return false;
            }
            finally
            {
                if (mySession != null)
                {
                    if (mySession.Opened)
                    {
                        mySession.Close();
                    }
                    mySession.Dispose();
                }
            }
        }


        #region SessionFileTransferProgress
        private static void SessionFileTransferProgress(object sender, FileTransferProgressEventArgs e)
        {

            // Copies WinSCP's file name, directory, overall and per-file progress, transfer rate
            // and Cancel into a new args object and raises the public event with a null sender.
            AIFileTransferProgressEventHandler(null,
                new AI_FileTransferProgressEventArgs(e.FileName, e.Directory, e.OverallProgress, e.FileProgress, e.CPS, e.Cancel));

        }
        #endregion




        #region checkFormatFTPDIRECTORY
        public static string checkFormatFTPDIRECTORY(string strFTPDIRECTORY)
        {
            // Turns any directory string into a relative form ending in "/", so file names can be
            // appended directly. Traces: "out\\sub" becomes "out/sub", then "./out/sub", then
            // "./out/sub/"; "/data" becomes "./data/"; "./x/" and "../y/" stay as they are; ""
            // becomes "./". A null argument throws when the check is on.
            if (m_bCheckFormatFTPDIRECTORY)
            {
                strFTPDIRECTORY = strFTPDIRECTORY.Replace("\\", "/");
                // Anything already starting with "." counts as relative and gets no prefix; a
                // leading "/" is anchored at "." by prefixing only the dot.
                if (!strFTPDIRECTORY.StartsWith("."))
                {
                    if (strFTPDIRECTORY.StartsWith("/"))
                    {
                        strFTPDIRECTORY = "." + strFTPDIRECTORY;
                    }
                    else
                    {
                        strFTPDIRECTORY = "./" + strFTPDIRECTORY;
                    }
                }
                // The trailing slash is what lets callers write directory + name without a
                // separator of their own.
                if (!strFTPDIRECTORY.EndsWith("/"))
                {
                    strFTPDIRECTORY = strFTPDIRECTORY + "/";
                }
            }
            return strFTPDIRECTORY;
        }
        #endregion


        private static string scanFingerprint(string FTPSERVER,
            string FTPUSER,
            string FTPPASSWORD,
            int Port = 21,
            bool Passiv = false,
            Protocol FTP_PROTOKOLL = Protocol.Ftp,
            FtpSecure FTP_SECURE = FtpSecure.None,
            int TimeOut = 0)
        {
            // Builds the same SessionOptions as getSession, but without fingerprint, key path or
            // host-key policy, and asks WinSCP for the server's fingerprint. It returns an empty
            // string on failure, which TestConnection treats as nothing new to try.
            WinSCP.Protocol Protokoll;
            WinSCP.Session mySession = null;

            m_strExceptionMsg = string.Empty;

            try
            {

                WinSCP.FtpSecure ftpSecure;
                // SHA-256 is requested for SFTP host keys and SHA-1 for FTPS certificates;
                // TestConnection calls this method only for SFTP or FTPS.
                string strFingerprintType = "SHA-1";

                if (FTP_PROTOKOLL == Protocol.SFTP)
                {
                    Protokoll = WinSCP.Protocol.Sftp;
                    strFingerprintType = "SHA-256";
                }
                else
                {
                    Protokoll = WinSCP.Protocol.Ftp;
                }

                switch (FTP_SECURE)
                {
                    case FtpSecure.None:
                        ftpSecure = WinSCP.FtpSecure.None;
                        break;
                    case FtpSecure.Explicit:
                        ftpSecure = WinSCP.FtpSecure.Explicit;
                        break;
                    case FtpSecure.Implicit:
                        ftpSecure = WinSCP.FtpSecure.Implicit;
                        break;
                    default:
                        ftpSecure = WinSCP.FtpSecure.None;
                        break;
                }

                SessionOptions mySessionOptions = new SessionOptions
                {
                    FtpSecure = ftpSecure,
                    HostName = FTPSERVER,
                    Password = FTPPASSWORD,
                    PortNumber = Port > 0 ? Port : getStandardPort(FTP_PROTOKOLL, FTP_SECURE),
                    Protocol = Protokoll,
                    TimeoutInMilliseconds = (TimeOut > 0 ? TimeOut : m_iTimeout),
                    UserName = FTPUSER
                };

                if (Passiv)
                {
                    mySessionOptions.FtpMode = WinSCP.FtpMode.Passive;
                }
                else
                {
                    mySessionOptions.FtpMode = WinSCP.FtpMode.Active;
                }


                // No progress handler is attached here, so a scan never raises
                // AIFileTransferProgressEventHandler.
                mySession = new WinSCP.Session();

                if (m_strExecutablePath != string.Empty)
                {
                    mySession.ExecutablePath = m_strExecutablePath + "WINSCP.EXE";
                }
                else
                {
                    // Same executable lookup as in getSession, so both honour setExecutablePath in
                    // the same way.
                    mySession.ExecutablePath = DBCode.GetSCHUH() + "DLL\\WINSCP.EXE";
                }

                //.. Scan Fingerprint
                return mySession.ScanFingerprint(mySessionOptions, strFingerprintType);

            }
            catch (Exception e)
            {
                m_strExceptionMsg = e.Message;
                if (m_bShowErrorMsg)
                {
                    MessageBox.Show(m_strExceptionMsg);
                }
                return "";
            }
        }


        #region AI_FilePermissions
        /// <summary>
        /// Read-only snapshot of WinSCP permission data, filled once by the constructor; no field
        /// changes afterwards.
        /// </summary>
        public class AI_FilePermissions
        {
            int m_iNumeric;
            string m_strOctal;
            bool m_bUserExecute;
            bool m_bUserRead;
            bool m_bUserWrite;
            bool m_bGroupExecute;
            bool m_bGroupRead;
            bool m_bGroupWrite;
            bool m_bOtherExecute;
            bool m_bOtherRead;
            bool m_bOtherWrite;
            bool m_bSetGid;
            bool m_bSetUid;
            bool m_bSticky;
            string m_strText;

            #region members...
            public int Numeric
            {
                get { return m_iNumeric; }
            }

            public string Octal
            {
                get { return m_strOctal; }
            }

            public bool UserExecute
            {
                get { return m_bUserExecute; }
            }

            public bool UserRead
            {
                get { return m_bUserRead; }
            }

            public bool UserWrite
            {
                get { return m_bUserWrite; }
            }

            public bool GroupExecute
            {
                get { return m_bGroupExecute; }
            }

            public bool GroupRead
            {
                get { return m_bGroupRead; }
            }

            public bool GroupWrite
            {
                get { return m_bGroupWrite; }
            }

            public bool OtherExecute
            {
                get { return m_bOtherExecute; }
            }

            public bool OtherRead
            {
                get { return m_bOtherRead; }
            }

            public bool OtherWrite
            {
                get { return m_bOtherWrite; }
            }

            private bool SetGid
            {
                get { return m_bSetGid; }
            }

            private bool SetUid
            {
                get { return m_bSetUid; }
            }

            public bool Sticky
            {
                get { return m_bSticky; }
            }

            public string Text
            {
                get { return m_strText; }
            }
            #endregion


            #region AI_FilePermissions
            /// <summary>
            /// Stores the values without checks; Numeric, Octal and Text are taken as passed and
            /// are not recomputed from the flags.
            /// </summary>
            public AI_FilePermissions(
                int iNumeric,
                string strOctal,
                bool bUserExecute,
                bool bUserRead,
                bool bUserWrite,
                bool bGroupExecute,
                bool bGroupRead,
                bool bGroupWrite,
                bool bOtherExecute,
                bool bOtherRead,
                bool bOtherWrite,
                bool bSetGid,
                bool bSetUid,
                bool bSticky,
                string strText
                )
            {
                m_iNumeric = iNumeric;
                m_strOctal = strOctal;
                m_bUserExecute = bUserExecute;
                m_bUserRead = bUserRead;
                m_bUserWrite = bUserWrite;
                m_bGroupExecute = bGroupExecute;
                m_bGroupRead = bGroupRead;
                m_bGroupWrite = bGroupWrite;
                m_bOtherExecute = bOtherExecute;
                m_bOtherRead = bOtherRead;
                m_bOtherWrite = bOtherWrite;
                m_bSetGid = bSetGid;
                m_bSetUid = bSetUid;
                m_bSticky = bSticky;
                m_strText = strText;
            }
            #endregion
        }
        #endregion

        #region AI_RemoteFileInfo
        /// <summary>
        /// Read-only copy of one remote directory entry, so callers of the list methods need no
        /// WinSCP types. FilePermissions may be null when WinSCP reported none.
        /// </summary>
        public class AI_RemoteFileInfo
        {
            char m_cFileType;
            string m_strFullName;
            string m_strGroup;
            bool m_bIsDirectory;
            bool m_bIsParentDirectory;
            bool m_bIsThisDirectory;
            DateTime m_dtLastWriteTime;
            long m_lLength;
            int m_iLength32;
            string m_strName;
            string m_strOwner;
            AI_FilePermissions m_oFilePermissions;

            #region members...
            public char FileType
            {
                get { return m_cFileType; }
            }

            public string FullName
            {
                get { return m_strFullName; }
            }

            public string Group
            {
                get { return m_strGroup; }
            }

            public bool IsDirectory
            {
                get { return m_bIsDirectory; }
            }

            public bool IsParentDirectory
            {
                get { return m_bIsParentDirectory; }
            }

            public bool IsThisDirectory
            {
                get { return m_bIsThisDirectory; }
            }

            public DateTime LastWriteTime
            {
                get { return m_dtLastWriteTime; }
            }

            public long Length
            {
                get { return m_lLength; }
            }

            public int Length32
            {
                get { return m_iLength32; }
            }

            public string Name
            {
                get { return m_strName; }
            }

            public string Owner
            {
                get { return m_strOwner; }
            }

            public AI_FilePermissions FilePermissions
            {
                get { return m_oFilePermissions; }
            }
            #endregion

            #region AI_RemoteFileInfo
            /// <summary>
            /// Plain assignment of all twelve values in the order ToAI_RemoteFileInfo passes them.
            /// </summary>
            public AI_RemoteFileInfo(
                char cFileType,
                string strFullName,
                string strGroup,
                bool bIsDirectory,
                bool bIsParentDirectory,
                bool bIsThisDirectory,
                DateTime dtLastWriteTime,
                long lLength,
                int iLength32,
                string strName,
                string strOwner,
                AI_FilePermissions oFilePermissions
                )
            {
                m_cFileType = cFileType;
                m_strFullName = strFullName;
                m_strGroup = strGroup;
                m_bIsDirectory = bIsDirectory;
                m_bIsParentDirectory = bIsParentDirectory;
                m_bIsThisDirectory = bIsThisDirectory;
                m_dtLastWriteTime = dtLastWriteTime;
                m_lLength = lLength;
                m_iLength32 = iLength32;
                m_strName = strName;
                m_strOwner = strOwner;
                m_oFilePermissions = oFilePermissions;
            }
            #endregion
        }
        #endregion


        /// <summary>
        /// Combined connection choice for selection lists; getProtokoll and getFtpSecure split it,
        /// and getFTPArt rebuilds it from the two parts.
        /// </summary>
        public enum AI_FTPArt
        {
            FTP,
            FTPS_Implicit,
            FTPS_Explicit,
            SFTP
        }

        /// <summary>
        /// Own protocol enum, so callers don't need WinSCP types; getSession and scanFingerprint
        /// map SFTP to WinSCP's Sftp and everything else to Ftp.
        /// </summary>
        public enum Protocol
        {
            Ftp,
            SFTP
        }

        /// <summary>
        /// Translated value by value to WinSCP.FtpSecure in getSession and scanFingerprint;
        /// certificate settings are applied only for Implicit and Explicit.
        /// </summary>
        public enum FtpSecure
        {
            None,
            Implicit,
            Explicit
        }


        #region EventArgs
        /// <summary>
        /// Event payload built only by SessionFileTransferProgress; every property except Cancel
        /// can be set only inside this assembly.
        /// </summary>
        public sealed class AI_FileTransferProgressEventArgs : EventArgs
        {
            public string FileName { get; internal set; }
            public string Directory { get; internal set; }
            public double OverallProgress { get; internal set; }
            public double FileProgress { get; internal set; }
            public int CPS { get; internal set; }
            public bool Cancel { get; set; }

            #region AI_FileTransferProgressEventArgs
            internal AI_FileTransferProgressEventArgs(string strFileName, string strDirectory, double dOverallProgress, double dFileProgress, int iCPS, bool bCancel)
            {
                this.FileName = strFileName;
                this.Directory = strDirectory;
                this.OverallProgress = dOverallProgress;
                this.FileProgress = dFileProgress;
                this.CPS = iCPS;
                this.Cancel = bCancel;
            }
            #endregion
        }
        #endregion
    }
}
