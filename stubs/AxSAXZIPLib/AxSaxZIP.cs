// Stands in for the SaxZIP ActiveX control (AxSAXZIPLib.AxSaxZIP): zips files with System.IO.Compression.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.IO.Compression;
using System.Windows.Forms;

namespace AxSAXZIPLib
{
    public class _DSaxZIPEvents_StatisticsEvent
    {
        public int totalPercent;
        public _DSaxZIPEvents_StatisticsEvent(int totalPercent) { this.totalPercent = totalPercent; }
    }

    public class _DSaxZIPEvents_ProcessMessagesEvent
    {
    }

    public delegate void _DSaxZIPEvents_StatisticsEventHandler(object sender, _DSaxZIPEvents_StatisticsEvent e);
    public delegate void _DSaxZIPEvents_ProcessMessagesEventHandler(object sender, _DSaxZIPEvents_ProcessMessagesEvent e);

    /// <summary>Adds the files of SourceDirectory that match IncludeFileMask to ZipFileName.</summary>
    public class AxSaxZIP : Control, ISupportInitialize
    {
        public const int ErrKeineDateien = 1, ErrQuelleFehlt = 2, ErrSchreiben = 3;

        public string SerialNumber { get; set; } = "";
        public bool StorePaths { get; set; }
        public string SourceDirectory { get; set; } = "";
        public string ZipFileName { get; set; } = "";
        public string IncludeFileMask { get; set; } = "*.*";
        public string ExcludeFileMask { get; set; } = "";
        /// <summary>Files last written before this date (any DateTime text) are skipped; empty = none.</summary>
        public string SkipFilesBeforeDate { get; set; } = "";
        public bool RecurseSubDirectories { get; set; }
        /// <summary>
        /// A plain property in this stub that nothing reads, unlike AxHost, where OcxState carries
        /// the saved state of the ActiveX control.
        /// </summary>
        public AxHost.State OcxState { get; set; }

        public event _DSaxZIPEvents_StatisticsEventHandler Statistics;
        public event _DSaxZIPEvents_ProcessMessagesEventHandler ProcessMessages;

        /// <summary>
        /// Empty in this stub, which derives from Control. AxHost's BeginInit and EndInit take part
        /// in creating the underlying ActiveX control.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>Returns 0 when every matching file was added, else an error code.</summary>
        public int Add()
        {
            string quelle = Pfad(SourceDirectory);
            if (!Directory.Exists(quelle)) return ErrQuelleFehlt;
            DateTime ab = DateTime.MinValue;
            if (!string.IsNullOrEmpty(SkipFilesBeforeDate)) ab = DateTime.Parse(SkipFilesBeforeDate);
            var dateien = new List<string>();
            // A name is taken once whatever its letter case, as on Windows: another spelling of a table
            // (a link X.DBF beside X.dbf) is the same file.
            var namen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (string datei in Directory.GetFiles(quelle, "*", RecurseSubDirectories ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly))
            {
                string name = Path.GetFileName(datei);
                if (Passt(name, IncludeFileMask) && !Passt(name, ExcludeFileMask) && File.GetLastWriteTime(datei) >= ab
                    && !string.Equals(Path.GetFullPath(datei), Path.GetFullPath(Pfad(ZipFileName)), StringComparison.Ordinal)
                    && namen.Add(datei))
                    dateien.Add(datei);
            }
            if (dateien.Count == 0) return ErrKeineDateien;
            try
            {
                string zip = Pfad(ZipFileName);
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(zip)));
                using (ZipArchive archiv = ZipFile.Open(zip, File.Exists(zip) ? ZipArchiveMode.Update : ZipArchiveMode.Create))
                {
                    for (int i = 0; i < dateien.Count; i++)
                    {
                        string eintrag = StorePaths ? dateien[i].Substring(quelle.TrimEnd(Path.DirectorySeparatorChar).Length + 1) : Path.GetFileName(dateien[i]);
                        if (archiv.Mode == ZipArchiveMode.Update) archiv.GetEntry(eintrag.Replace('\\', '/'))?.Delete();
                        archiv.CreateEntryFromFile(dateien[i], eintrag.Replace('\\', '/'));
                        Statistics?.Invoke(this, new _DSaxZIPEvents_StatisticsEvent((i + 1) * 100 / dateien.Count));
                        ProcessMessages?.Invoke(this, new _DSaxZIPEvents_ProcessMessagesEvent());
                    }
                }
            }
            catch (IOException) { return ErrSchreiben; }
            catch (UnauthorizedAccessException) { return ErrSchreiben; }
            return 0;
        }

        public string GetZipErrorDescription(int code) => Beschreibung(code);
        public string GetUnzipErrorDescription(int code) => Beschreibung(code);

        static string Beschreibung(int code)
        {
            switch (code)
            {
                case 0: return "OK";
                case ErrKeineDateien: return "Keine passenden Dateien gefunden";
                case ErrQuelleFehlt: return "Quellverzeichnis nicht gefunden";
                case ErrSchreiben: return "ZIP-Datei konnte nicht geschrieben werden";
                default: return "Unbekannter Fehler " + code;
            }
        }

        static string Pfad(string pfad) => (pfad ?? "").Replace('\\', Path.DirectorySeparatorChar);

        /// <summary>DOS-style mask (* and ?), letter case ignored.</summary>
        static bool Passt(string name, string maske) =>
            !string.IsNullOrEmpty(maske) && Passt(name.ToUpperInvariant(), 0, maske.ToUpperInvariant(), 0);

        static bool Passt(string s, int i, string m, int j)
        {
            while (j < m.Length)
            {
                if (m[j] == '*')
                {
                    for (int k = i; k <= s.Length; k++) if (Passt(s, k, m, j + 1)) return true;
                    return false;
                }
                if (i >= s.Length || (m[j] != '?' && m[j] != s[i])) return false;
                i++; j++;
            }
            return i == s.Length;
        }
    }
}
