using System;
using System.IO;

namespace MidaVik {
    /// <summary>
    /// Dateien in ZIP Packen
    /// </summary>
    public class MidaVik
    {
        /// <summary>
        /// Dateien in ZipFile packen
        /// </summary>
        /// <param name="strZipFile">Name des Zip-Files einschliesslich der Endung (Fehler, falls == null)</param>
        /// <param name="vStrFiles">Namen der Dateien (Fehler, falls == null; gibt false bei Array-Größe == 0</param>
        /// <param name="bCreate">ob das Ziel-File neu erzeugt werden soll; falls false, wird es nur angehängt</param>
        /// <param name="bDateTimeNow">ob das Änderungsdatum bei den gezipten Dateien auf aktuell gesetzt wird</param>
        /// <returns>ob OK</returns>
        public static bool createZip(string strZipFile, string[] vStrFiles, Boolean bCreate = true, Boolean bDateTimeNow = true) {
            // Returns false before touching the file system when there is nothing to pack.
            if (strZipFile == null || vStrFiles == null || vStrFiles.Length == 0) {
                return false;
            }
            try {
                // Create truncates an existing archive; when appending, its entries are read first and
                // written again. Any exception below turns into false, and
                // whatever was written so far stays on disk.
                byte[] oldZip = (!bCreate && File.Exists(strZipFile)) ? File.ReadAllBytes(strZipFile) : null;
                using (global::MidaVik.SharpZipLib.Zip.ZipOutputStream s = new global::MidaVik.SharpZipLib.Zip.ZipOutputStream(File.Open(strZipFile, FileMode.Create))) {
                    // 9 is the highest compression level; 0 stores without compression.
                    s.SetLevel(9);
                    byte[] buffer = new byte[4096];
                    if (oldZip != null) {
                        using (global::MidaVik.SharpZipLib.Zip.ZipInputStream zin = new global::MidaVik.SharpZipLib.Zip.ZipInputStream(new MemoryStream(oldZip))) {
                            global::MidaVik.SharpZipLib.Zip.ZipEntry oldEntry;
                            while ((oldEntry = zin.GetNextEntry()) != null) {
                                global::MidaVik.SharpZipLib.Zip.ZipEntry copy = new global::MidaVik.SharpZipLib.Zip.ZipEntry(oldEntry.Name);
                                copy.DateTime = oldEntry.DateTime;
                                s.PutNextEntry(copy);
                                int oldBytes;
                                while ((oldBytes = zin.Read(buffer, 0, buffer.Length)) > 0) {
                                    s.Write(buffer, 0, oldBytes);
                                }
                            }
                        }
                    }
                    foreach (string file in vStrFiles) {
                        // Only the file name becomes the entry name, so directories are flattened.
                        // Two inputs with the same name give two entries with the same name.
                        global::MidaVik.SharpZipLib.Zip.ZipEntry entry = new global::MidaVik.SharpZipLib.Zip.ZipEntry(Path.GetFileName(file));
                        if (bDateTimeNow) {
                            entry.DateTime = DateTime.Now;
                        } else {
                            FileInfo fileInfo = new FileInfo(file);
                            entry.DateTime = fileInfo.LastWriteTime;
                        }
                        s.PutNextEntry(entry);
                        using (FileStream fs = File.OpenRead(file)) {
                            int sourceBytes;
                            // The final read returns 0 and writes nothing, which ends the loop.
                            do {
                                sourceBytes = fs.Read(buffer, 0, buffer.Length);
                                s.Write(buffer, 0, sourceBytes);
                            } while (sourceBytes > 0);
                        }
                    }
                    // Finish writes the central directory that lists the entries.
                    s.Finish();
                    s.Close();
                }
                return true;
            } catch (Exception) {
                return false;
            }
        }

        /// <summary>
        /// aus Zip-File extrahieren
        /// </summary>
        /// <param name="strZipFile">Name des Zip-Files einschliesslich der Endung (Fehler, falls == null)</param>
        /// <param name="strTargetDir">Zielverzeichnis (Fehler, falls == null)</param>
        /// <returns>ob OK</returns>
        public static bool extractZip(string strZipFile, string strTargetDir) {
            return extractZip(strZipFile, strTargetDir, null);
        }

        /// <summary>
        /// aus Zip-File extrahieren
        /// </summary>
        /// <param name="strZipFile">Name des Zip-Files einschliesslich der Endung (Fehler, falls == null)</param>
        /// <param name="strTargetDir">Zielverzeichnis (Fehler, falls == null)</param>
        /// <param name="strPassword">Password (null, falls keines)</param>
        /// <returns>ob OK</returns>
        public static bool extractZip(string strZipFile, string strTargetDir, string strPassword) {
            if (strZipFile == null || strTargetDir == null) {
                return false;
            }
            if (!Directory.Exists(strTargetDir)) {
                Directory.CreateDirectory(strTargetDir);
            }
            // Unlike createZip, exceptions from opening or reading the archive reach the caller.
            // False here only means a null argument.
            using (global::MidaVik.SharpZipLib.Zip.ZipInputStream s = new global::MidaVik.SharpZipLib.Zip.ZipInputStream(File.OpenRead(strZipFile))) {
                if (strPassword != null) {
                    s.Password = strPassword;
                }
                global::MidaVik.SharpZipLib.Zip.ZipEntry entry;
                while ((entry = s.GetNextEntry()) != null) {
                    // Directory parts are dropped, so all files land flat in the target directory.
                    // Directory entries have an empty name and are skipped, and a later entry with
                    // the same name overwrites an earlier one.
                    string fileName = Path.GetFileName(entry.Name);
                    if (fileName != String.Empty) {
                        using (FileStream streamWriter = File.Create(Path.Combine(strTargetDir, fileName))) {
                            int size = 2048;
                            byte[] data = new byte[2048];
                            while (true) {
                                size = s.Read(data, 0, data.Length);
                                if (size > 0) {
                                    streamWriter.Write(data, 0, size);
                                } else {
                                    break;
                                }
                            }
                        }
                    }
                }
            }
            return true;
        }
    }
}
