' Exports one register's DSFinV-K closing data for a date range into semicolon-separated CSV files
' plus an index.xml, optionally zipped, and copies matching TAR backups next to them. export walks
' the register's closing table over the range. For each closing found in the DSFinV-K closing
' table, exportAusDSFinVK writes rows through the table cache getDatenbank and the per-file
' writers of getStreamWriter, both created lazily. These caches, the collected VAT keys, TSE IDs
' and receipt IDs, and the current Z number are instance state shared by all export methods, so a
' closing's rows must be written in the order exportAusDSFinVK uses. In per-closing mode each
' closing gets its own subfolder, index.xml and zip; otherwise all closings share one set of
' files, and CDSFinVK_Export_Ergebnis gathers per-day counts for the caller and the optional info
' CSV.
Imports System.Globalization

Namespace Kasse.KassenSichV
    Public Class CDSFinVK_Export


        ''' <summary>
        ''' Table key for the company master. It is read only when an owner company number was set
        ''' through setAgenturExportAktiv, it is opened from m_strDateiPfadHIS rather than the
        ''' register path, and it has no output file of its own.
        ''' </summary>
        Private Const Key_HIS_Firmen As String = "HIS_Firmen"
#Region "DSFinVK-Records"
        ''' <summary>
        ''' Each key names one source table and, through getStreamWriter, at most one CSV file.
        ''' getDatenbank and getStreamWriter both switch on these strings, so a new table needs a
        ''' case in both and, if its database is required, a check in pruefeDBF.
        ''' </summary>
        Private Const Key_HISPOS_AbschlussXXX As String = "HISPOS_AbschlussXXX"
        Private Const Key_DSFinVK_AbschlussXXX As String = "DSFinVK_AbschlussXXX"
        Private Const Key_DSFinVK_Historie_FirmenXXX As String = "DSFinVK_Historie_FirmenXXX"
        Private Const Key_DSFinVK_Stamm_OrteXXX As String = "DSFinVK_Stamm_OrteXXX"
        Private Const Key_DSFinVK_Historie_FilialenXXX As String = "DSFinVK_Historie_FilialenXXX"
        Private Const Key_DSFinVK_Stamm_KassenXXX As String = "DSFinVK_Stamm_KassenXXX"
        Private Const Key_DSFinVK_Historie_KassenXXX As String = "DSFinVK_Historie_KassenXXX"
        Private Const Key_DSFinVK_Stamm_TerminalsXXX As String = "DSFinVK_Stamm_TerminalsXXX"
        Private Const Key_DSFinVK_Stamm_AgenturenXXX As String = "DSFinVK_Stamm_AgenturenXXX"
        Private Const Key_DSFinVK_Stamm_UmsatzsteuerXXX As String = "DSFinVK_Stamm_UmsatzsteuerXXX"
        Private Const Key_DSFinVK_Historie_UmsatzsteuerXXX As String = "DSFinVK_Historie_UmsatzsteuerXXX"
        Private Const Key_DSFinVK_Stamm_TSEXXX As String = "DSFinVK_Stamm_TSEXXX"
        Private Const Key_DSFinVK_Historie_TSEXXX As String = "DSFinVK_Historie_TSEXXX"

        Private Const Key_DSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX As String = "DSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX"
        Private Const Key_DSFinVK_Abschluss_ZahlartenXXX As String = "DSFinVK_Abschluss_ZahlartenXXX"
        Private Const Key_DSFinVK_Abschluss_WaehrungenXXX As String = "DSFinVK_Abschluss_WaehrungenXXX"

        Private Const Key_DSFinVK_BonkopfXXX As String = "DSFinVK_BonkopfXXX"
        Private Const Key_DSFinVK_Historie_PersonalXXX As String = "DSFinVK_Historie_PersonalXXX"
        Private Const Key_DSFinVK_Historie_KundenXXX As String = "DSFinVK_Historie_KundenXXX"
        Private Const Key_DSFinVK_Bonkopf_BonNotizXXX As String = "DSFinVK_Bonkopf_BonNotizXXX"
        Private Const Key_DSFinVK_Bonkopf_AbrechnungskreisXXX As String = "DSFinVK_Bonkopf_AbrechnungskreisXXX"
        Private Const Key_DSFinVK_Bonkopf_UmsatzsteuerXXX As String = "DSFinVK_Bonkopf_UmsatzsteuerXXX"
        Private Const Key_DSFinVK_Bonkopf_ZahlartenXXX As String = "DSFinVK_Bonkopf_ZahlartenXXX"

        Private Const Key_DSFinVK_BonposXXX As String = "DSFinVK_BonposXXX"
        Private Const Key_DSFinVK_Historie_ArtikelXXX As String = "DSFinVK_Historie_ArtikelXXX"
        Private Const Key_DSFinVK_Bonpos_UmsatzsteuerXXX As String = "DSFinVK_Bonpos_UmsatzsteuerXXX"
        Private Const Key_DSFinVK_Bonpos_PreisfindungXXX As String = "DSFinVK_Bonpos_PreisfindungXXX"
        Private Const Key_DSFinVK_Bonpos_ZusatzinfoXXX As String = "DSFinVK_Bonpos_ZusatzinfoXXX"
        Private Const Key_DSFinVK_Bon_ReferenzenXXX As String = "DSFinVK_Bon_ReferenzenXXX"
        Private Const Key_DSFinVK_Bonkopf_TransaktionXXX As String = "DSFinVK_Bonkopf_TransaktionXXX"
        Private Const Key_DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX As String = "DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX"
        Private Const Key_DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX As String = "DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX"

#End Region


        ''' <summary>
        ''' Register identifier passed to every table constructor, which derives the table's
        ''' database name from it; pruefeDBF builds its expected file names the same way.
        ''' </summary>
        Private m_strKasse As String
        Private m_strDateiPfad As String
        ''' <summary>
        ''' Folder of the company master and of the country lookup; it is read only when an owner
        ''' company number is set.
        ''' </summary>
        Private m_strDateiPfadHIS As String = ""
        Private m_strBackupTARPfad As String
        ''' <summary>
        ''' When True, export keeps existing .ntx index files before reindexing and the backup
        ''' search looks for .tar files; when False the .ntx files are deleted first and .zip
        ''' backups are searched.
        ''' </summary>
        Private m_bAufrufAusKasse As Boolean
        Private m_strZKasseID As String
        ''' <summary>
        ''' Run folder created by export under the caller's target folder; every CSV file, index.xml
        ''' and zip of the run is built inside it.
        ''' </summary>
        Private m_strZielVerzeichnis As String

        ''' <summary>
        ''' Cache of opened tables by key. Each entry stays open, with its cursor position, until
        ''' closeDatenbanken, so methods that use the same table move the same cursor and each must
        ''' seek before reading.
        ''' </summary>
        Private m_slistDatenbanken As New SortedList(Of String, CHISDatenbank)
        ''' <summary>
        ''' Open CSV writers by key. In per-closing mode it is emptied after each closing; otherwise
        ''' it stays filled across closings, so later closings append rows to the same files.
        ''' </summary>
        Private m_slistStreamWriter As New SortedList(Of String, IO.StreamWriter)
        ''' <summary>
        ''' Full paths of every file written for the current package, including index.xml.
        ''' ExportPacken uses it as the zip content list and deleteStreamWriterDateien as its delete
        ''' list.
        ''' </summary>
        Private m_listStreamWriterDateinamen As New List(Of String)
        ''' <summary>
        ''' Separator and text qualifier with their replacements, applied by getText4Export: a
        ''' semicolon inside a value becomes a comma and double quotes are dropped, so no value can
        ''' split or unbalance a row.
        ''' </summary>
        Private m_strSpaltentrenner As String = ";"
        Private m_strSpaltentrenner_Ersatz As String = ","
        Private m_strTextbegrenzer As String = """"
        Private m_strTextbegrenzer_Ersatz As String = ""

        ''' <summary>
        ''' Z number of the closing being exported, taken from the register's closing table; every
        ''' Abschluss and Historie lookup except the TSE history is keyed by it.
        ''' </summary>
        Private m_iSuche_ZNr As Integer = 0
        ''' <summary>
        ''' Start and end receipt IDs of the exported closings; m_strZNrEnde is the key for the TSE
        ''' history lookup in exportAusDSFinVK_Stamm_TSEXXX.
        ''' </summary>
        Private m_strZNrStart As String = ""
        Private m_strZNrEnde As String = ""
        ''' <summary>
        ''' Z number and creation stamp of the current closing, written into the second and third
        ''' column of every CSV row.
        ''' </summary>
        Private m_strExport_ZNr As String = ""
        Private m_strExport_ZErstellung As String
        ''' <summary>
        ''' VAT keys met in the business case rows of the current closing. vat.csv gets one row per
        ''' key, so the business cases must be written before vat.csv.
        ''' </summary>
        Private m_listExport_UStSchluessel As New List(Of Integer)
        ''' <summary>
        ''' TSE IDs above zero met in the receipt heads and TSE transactions of the current closing;
        ''' tse.csv gets one row per ID.
        ''' </summary>
        Private m_listExport_TSEID As New List(Of UShort)
        ''' <summary>
        ''' Per-closing subfolder name inside the run folder, or empty so the files land directly in
        ''' the run folder, since Path.Combine skips an empty segment.
        ''' </summary>
        Private m_strExport_Unterverzeichnis As String = ""
        ''' <summary>
        ''' First and last Z number of the current package, used for the zip file name. They are
        ''' reset per closing only in per-closing mode, so in shared mode they span the whole run.
        ''' </summary>
        Private m_strExport_ErstZNr As String = ""
        Private m_strExport_LetztZNr As String = ""
        ''' <summary>
        ''' German culture makes formatNumber4Export write a decimal comma, which cannot clash with
        ''' the semicolon column separator.
        ''' </summary>
        Private m_oCultureInfoDE As CultureInfo = CultureInfo.CreateSpecificCulture("de-DE")

        ''' <summary>
        ''' Agency number written into the AGENTUR_ID columns; 0 means no agency, and only
        ''' setAgenturExportAktiv raises it to 1.
        ''' </summary>
        Private m_iAgenturID As Integer = 0
        Private m_strInhaberFirmaNr As String = ""

        ''' <summary>
        ''' Stores the paths and the mode. Only the register data path gets a trailing backslash,
        ''' because export builds the .ntx delete pattern by plain string concatenation with it.
        ''' </summary>
        Public Sub New(ByVal strKasse As String, ByVal strDateiPfad As String, ByVal strDateiPfadHIS As String, ByVal strBackupTARPfad As String, ByVal bAufrufAusKasse As Boolean)
            m_strKasse = strKasse
            m_strDateiPfad = strDateiPfad
            m_strDateiPfadHIS = strDateiPfadHIS
            m_strBackupTARPfad = strBackupTARPfad
            m_bAufrufAusKasse = bAufrufAusKasse

            If Not m_strDateiPfad.EndsWith("\") Then m_strDateiPfad &= "\"
        End Sub

        ''' <summary>
        ''' Switches later exports to agency mode. Closing rows then take the owner company from the
        ''' company master under strInhaberFirmaNr, the closing's historic company becomes the
        ''' agency partner in pa.csv, and the AGENTUR_ID columns carry 1. It must be called before
        ''' export to take effect.
        ''' </summary>
        Public Sub setAgenturExportAktiv(ByVal strInhaberFirmaNr As String)
            m_iAgenturID = 1
            m_strInhaberFirmaNr = strInhaberFirmaNr
        End Sub


        ''' <summary>
        ''' Returns a result with FehlerText set when a folder or a required table is missing,
        ''' otherwise with per-day counts. dtDatumVon and dtDatumBis are whole days, both included.
        ''' With bExportProAbschluss each closing gets its own subfolder and package; otherwise all
        ''' closings in range share one set of files.
        ''' </summary>
        Public Function export(ByVal strZKasseID As String, ByVal dtDatumVon As DateTime, ByVal dtDatumBis As DateTime, ByVal strZielVerzeichnis As String,
                               ByVal bExportProAbschluss As Boolean, ByVal iZipModus As Integer, ByVal bExportInfoCSV As Boolean) As CDSFinVK_Export_Ergebnis
            'iZipModus::  0 -> nicht zippen
            '             1 -> zippen ohne die einzelnen Dateien nach dem Zippen wieder zu loeschen
            '             2 -> zippen und die einzelnen Dateien nach dem Zippen wieder loeschen

            Dim DSFinVK_Version As String = "2.3" 'Version, unter der ggf. tatsächliche index.xml-Datei gesucht wird: "DSFinV-K_index_" & DSFinVK_Version & ".xml" 

            ' Fresh result. Its FehlerText stays empty on success, and the early returns below
            ' hand it back with only the error text filled.
            Dim oDSFinVK_Export_Ergebnis As New CDSFinVK_Export_Ergebnis
            If Not IO.Directory.Exists(m_strDateiPfad) Then
                oDSFinVK_Export_Ergebnis.FehlerText = "Datei-Pfad exitiert nicht"
                Return oDSFinVK_Export_Ergebnis
            End If
            If Not IO.Directory.Exists(strZielVerzeichnis) Then
                oDSFinVK_Export_Ergebnis.FehlerText = "Ziel-Verzeichnis exitiert nicht"
                Return oDSFinVK_Export_Ergebnis
            End If

            ' All required tables are checked before any folder is created or any index file
            ' deleted, so a missing table leaves both the data path and the target folder
            ' untouched.
            Dim listFehlendeDBF As List(Of String) = pruefeDBF(m_strKasse, m_strDateiPfad)
            If listFehlendeDBF.Count > 0 Then
                oDSFinVK_Export_Ergebnis.FehlerText = "Fehlende DSFinV-K-Datenbanken: "
                For Each strFehlendeDBF As String In listFehlendeDBF
                    oDSFinVK_Export_Ergebnis.FehlerText &= strFehlendeDBF & ", "
                Next
                ' Removes the trailing separator. For missing A.DBF and B.DBF the text ends in
                ' "A.DBF, B.DBF, ": Trim drops the space and Trim(","c) the comma, giving "A.DBF,
                ' B.DBF".
                oDSFinVK_Export_Ergebnis.FehlerText = oDSFinVK_Export_Ergebnis.FehlerText.Trim.Trim(","c)
                Return oDSFinVK_Export_Ergebnis
            End If

            m_strZKasseID = strZKasseID
            ' The timestamp to the second keeps runs apart: for register K1 the run folder is
            ' DSFinVKExport_K1_ followed by yyyyMMdd_HHmmss.
            m_strZielVerzeichnis = IO.Path.Combine(strZielVerzeichnis, $"DSFinVKExport_{m_strZKasseID}_{DateTime.Now.ToString("yyyyMMdd_HHmmss")}")
            If Not IO.Directory.Exists(m_strZielVerzeichnis) Then IO.Directory.CreateDirectory(m_strZielVerzeichnis)

            ' The index files are deleted before ReindexKassenDB_DSFinVK runs, so the indexes are
            ' built anew from the table data; this step is skipped when the export is called from
            ' the register itself.
            If Not m_bAufrufAusKasse Then globale_Funktionen.LoescheDatei($"{m_strDateiPfad}*.ntx", Nothing)
            DSFinVK.ReindexKassenDB_DSFinVK(m_strKasse, m_strDateiPfad, False)

            ' Range bounds in the same text layout as FeldDatum & FeldZeit: yyyyMMdd followed by
            ' 00:00:00 for the first day and by 23:59:59 for the last day, so the whole last day
            ' is inside the range.
            Dim strDatumVonS As String = dtDatumVon.ToString("yyyyMMdd") & "00:00:00"
            Dim strDatumBisS As String = dtDatumBis.ToString("yyyyMMdd") & "23:59:59"

            Dim oHISAbschlussXXX As CHISAbschlussXXX = CType(getDatenbank(Key_HISPOS_AbschlussXXX), CHISAbschlussXXX)
            oHISAbschlussXXX.SucheRC(strDatumVonS)
            ' The closing time is compared as a string: FeldDatum & FeldZeit against yyyyMMdd
            ' followed by hh:mm:ss. This orders correctly only while both fields keep that
            ' fixed-width layout. If SucheRC leaves the table at EOF, the loop body never runs
            ' and nothing is exported.
            While oHISAbschlussXXX.FeldDatum & oHISAbschlussXXX.FeldZeit <= strDatumBisS AndAlso Not oHISAbschlussXXX.EOF

                If bExportProAbschluss AndAlso m_slistStreamWriter.Count > 0 Then
                    'neue Abschluss-Zeile in den Trefferbereich -> bisherige Daten abschließen und weiter gehen
                    flushStreamWriter()
                    closeStreamWriter(True)
                    m_slistStreamWriter.Clear()
                    copyIndexXML(DSFinVK_Version)
                    ' ExportPacken runs only in zip mode 1 or 2. The loose files are deleted only
                    ' in mode 2, and only when the zip was created, since ExportPacken returns an
                    ' empty string on failure. In mode 2 the zip moves up into the target folder, as
                    ' the last one does after the loop, before the run folder is deleted there.
                    Dim strZipDatei As String = If(iZipModus > 0, ExportPacken(), String.Empty)
                    If strZipDatei <> String.Empty AndAlso iZipModus = 2 Then
                        deleteStreamWriterDateien()
                        IO.File.Move(strZipDatei, IO.Path.Combine(strZielVerzeichnis, IO.Path.GetFileName(strZipDatei)))
                    End If
                    ' Empties the path list after packing, so the next closing's zip holds only
                    ' its own files.
                    m_listStreamWriterDateinamen.Clear()
                End If

                ' Clears the state of the previous closing. The first and last Z number are
                ' cleared only in per-closing mode, so in shared mode the zip name spans every
                ' closing.
                resetExportMember(bExportProAbschluss)
                ' Set after the reset, because resetExportMember zeroes it; every lookup for this
                ' closing uses this value.
                m_iSuche_ZNr = oHISAbschlussXXX.FeldZNr
                If bExportProAbschluss Then
                    m_strZNrStart = ""
                    m_strZNrEnde = ""
                    ' D06 pads the number to six digits: Z number 42 of register K1 gives the
                    ' subfolder K1_ZNr_000042.
                    m_strExport_Unterverzeichnis = $"{m_strZKasseID}_ZNr_{m_iSuche_ZNr:D06}"
                End If


                Dim oDSFinVK_AbschlussXXX As CHISDSFinVK_AbschlussXXX = CType(getDatenbank(Key_DSFinVK_AbschlussXXX), CHISDSFinVK_AbschlussXXX)
                ' SucheAbschluss looks up the closing by register ID and Z number in the DSFinV-K
                ' closing table; only a hit creates the subfolder and writes rows through
                ' exportAusDSFinVK.
                If oDSFinVK_AbschlussXXX.SucheAbschluss(m_strZKasseID, m_iSuche_ZNr) Then
                    If m_strExport_Unterverzeichnis <> String.Empty Then
                        If Not IO.Directory.Exists(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis)) Then
                            IO.Directory.CreateDirectory(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis))
                        End If
                    End If

                    ' In shared mode the start ID is kept from the first closing while the end ID
                    ' moves on with each closing, so together they span the run; in per-closing
                    ' mode both were just cleared and describe this closing only.
                    If m_strZNrStart = "" Then m_strZNrStart = oDSFinVK_AbschlussXXX.FeldZStartID.TrimEnd
                    m_strZNrEnde = oDSFinVK_AbschlussXXX.FeldZEndeID.TrimEnd
                    exportAusDSFinVK(oDSFinVK_AbschlussXXX, oDSFinVK_Export_Ergebnis)
                Else
                    exportAusHISPOS()
                End If


                ' Advances the closing cursor. No other method uses the HISPOS closing key, so
                ' nothing else moves this cursor between iterations.
                oHISAbschlussXXX.Skip(1)
            End While

            ' Tables are closed once after the loop, while the writers of the last package are
            ' still open; they are finished below.
            closeDatenbanken()

            ' Finishes the last package the same way as inside the loop. In zip mode 2 the run
            ' folder is deleted only after the moved zip is found in the target folder, and any
            ' exception there is swallowed, so the result is still returned.
            If m_slistStreamWriter.Count > 0 Then
                flushStreamWriter()
                closeStreamWriter(True)
                m_slistStreamWriter.Clear()
                copyIndexXML(DSFinVK_Version)
                If iZipModus > 0 Then
                    Dim strZipFile As String = ExportPacken()
                    If strZipFile <> String.Empty AndAlso iZipModus = 2 Then
                        deleteStreamWriterDateien()
                        Try
                            IO.File.Move(strZipFile, IO.Path.Combine(strZielVerzeichnis, IO.Path.GetFileName(strZipFile)))
                            If IO.File.Exists(IO.Path.Combine(strZielVerzeichnis, IO.Path.GetFileName(strZipFile))) Then
                                IO.Directory.Delete(m_strZielVerzeichnis, True)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                End If
                m_listStreamWriterDateinamen.Clear()
            End If

            ' Backups are searched only when a backup path was given; they are unpacked or copied
            ' into the caller's target folder, not into the run folder.
            If m_strBackupTARPfad <> String.Empty Then
                Dim slistDatumTARExporte As SortedList(Of String, List(Of String)) = kopiereTARExporte(strZKasseID, dtDatumVon, dtDatumBis, strZielVerzeichnis)
                For Each KVDatum As KeyValuePair(Of String, List(Of String)) In slistDatumTARExporte
                    For Each strTARExport As String In KVDatum.Value
                        ' Counts one TAR export for each file returned under that day.
                        oDSFinVK_Export_Ergebnis.addiereTARExport(KVDatum.Key)
                    Next
                Next
            End If

            ' The info CSV goes into the caller's target folder, named by register and requested
            ' range, and overwrites an earlier file of that name.
            If bExportInfoCSV Then
                Using swInfoCSV As New System.IO.StreamWriter(IO.Path.Combine(strZielVerzeichnis, $"ExportInfo_{strZKasseID}_{dtDatumVon.ToString("yyyyMMdd")}_bis_{dtDatumBis.ToString("yyyyMMdd")}.csv"), False, System.Text.Encoding.Default)
                    If oDSFinVK_Export_Ergebnis.FehlerText = String.Empty Then
                        swInfoCSV.WriteLine("Datum;AnzBelege;BelegNrVon;BelegNrBis;AnzAbschluesse;ZNrVon;ZNrBis;AnzTARExporte")
                        ' The sorted list holds one entry per day and, under the empty key, the
                        ' running total; the empty key sorts before every day.
                        For Each KVDSFinVK_Export_Ergebnis_Detail As KeyValuePair(Of String, CDSFinVK_Export_Ergebnis.CDSFinVK_Export_Ergebnis_Detail) In oDSFinVK_Export_Ergebnis.ListeDatum_Export_Ergebnis_Detail
                            Dim strZeile As String
                            If KVDSFinVK_Export_Ergebnis_Detail.Key = String.Empty Then
                                strZeile = "Summe;"
                            Else
                                strZeile = KVDSFinVK_Export_Ergebnis_Detail.Key & ";"
                            End If
                            strZeile &= KVDSFinVK_Export_Ergebnis_Detail.Value.AnzahlBelege.ToString & ";" & KVDSFinVK_Export_Ergebnis_Detail.Value.BelegNrMin & ";" & KVDSFinVK_Export_Ergebnis_Detail.Value.BelegNrMax _
                                & ";" & KVDSFinVK_Export_Ergebnis_Detail.Value.AnzahlAbschluesse.ToString & ";" & KVDSFinVK_Export_Ergebnis_Detail.Value.ZNrMin.ToString & ";" & KVDSFinVK_Export_Ergebnis_Detail.Value.ZNrMax.ToString _
                                & ";" & KVDSFinVK_Export_Ergebnis_Detail.Value.AnzahlTARExporte.ToString
                            ' Only rows with a day key are written; the total entry is built but
                            ' not written.
                            If KVDSFinVK_Export_Ergebnis_Detail.Key <> String.Empty Then swInfoCSV.WriteLine(strZeile)
                        Next
                    Else
                        swInfoCSV.WriteLine(oDSFinVK_Export_Ergebnis.FehlerText)
                    End If
                    swInfoCSV.Close()
                End Using
            End If

            Return oDSFinVK_Export_Ergebnis
        End Function

        ''' <summary>
        ''' Creates each required table object only to read its cDatenbankName, then checks for that
        ''' name plus .DBF in strDateiPfad. It returns the missing file names in check order, or an
        ''' empty list when all exist. The company master and the tables marked here as having no
        ''' database are not checked.
        ''' </summary>
        Private Function pruefeDBF(ByVal strKasse As String, ByVal strDateiPfad As String) As List(Of String)
            pruefeDBF = New List(Of String)

            Dim oHISAbschlussXXX As New CHISAbschlussXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oHISAbschlussXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oHISAbschlussXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_AbschlussXXX As New CHISDSFinVK_AbschlussXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_AbschlussXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_AbschlussXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_FirmenXXX As New CHISDSFinVK_Historie_FirmenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_FirmenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_FirmenXXX.cDatenbankName & ".DBF")

            'CHISDSFinVK_Stamm_OrteXXX: Daten stehen in CHISDSFinVK_Historie_FilialenXXX und CHISDSFinVK_Historie_FirmenXXX
            'CHISDSFinVK_Stamm_KassenXXX: Grundsätzlich Daten auf aktuellem Stand

            Dim oDSFinVK_Historie_FilialenXXX As New CHISDSFinVK_Historie_FilialenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_FilialenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_FilialenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_KassenXXX As New CHISDSFinVK_Historie_KassenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_KassenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_KassenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_UmsatzsteuerXXX As New CHISDSFinVK_Historie_UmsatzsteuerXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_UmsatzsteuerXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_UmsatzsteuerXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_TSEXXX As New CHISDSFinVK_Historie_TSEXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_TSEXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_TSEXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX As New CHISDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Abschluss_ZahlartenXXX As New CHISDSFinVK_Abschluss_ZahlartenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Abschluss_ZahlartenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Abschluss_ZahlartenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Abschluss_WaehrungenXXX As New CHISDSFinVK_Abschluss_WaehrungenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Abschluss_WaehrungenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Abschluss_WaehrungenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_BonkopfXXX As New CHISDSFinVK_BonkopfXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_BonkopfXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_BonkopfXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_PersonalXXX As New CHISDSFinVK_Historie_PersonalXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_PersonalXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_PersonalXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_KundenXXX As New CHISDSFinVK_Historie_KundenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_KundenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_KundenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonkopf_BonNotizXXX As New CHISDSFinVK_Bonkopf_BonNotizXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonkopf_BonNotizXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonkopf_BonNotizXXX.cDatenbankName & ".DBF")

            'CHISDSFinVK_Bonkopf_AbrechnungskreisXXX: aktuell nicht implementiert -> keine Datenbank!

            Dim oDSFinVK_Bonkopf_UmsatzsteuerXXX As New CHISDSFinVK_Bonkopf_UmsatzsteuerXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonkopf_UmsatzsteuerXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonkopf_UmsatzsteuerXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonkopf_ZahlartenXXX As New CHISDSFinVK_Bonkopf_ZahlartenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonkopf_ZahlartenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonkopf_ZahlartenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_BonposXXX As New CHISDSFinVK_BonposXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_BonposXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_BonposXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Historie_ArtikelXXX As New CHISDSFinVK_Historie_ArtikelXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Historie_ArtikelXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Historie_ArtikelXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonpos_UmsatzsteuerXXX As New CHISDSFinVK_Bonpos_UmsatzsteuerXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonpos_UmsatzsteuerXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonpos_UmsatzsteuerXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonpos_PreisfindungXXX As New CHISDSFinVK_Bonpos_PreisfindungXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonpos_PreisfindungXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonpos_PreisfindungXXX.cDatenbankName & ".DBF")

            'CHISDSFinVK_Bonpos_ZusatzinfoXXX: aktuell nicht implementiert -> keine Datenbank!

            Dim oDSFinVK_Bon_ReferenzenXXX As New CHISDSFinVK_Bon_ReferenzenXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bon_ReferenzenXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bon_ReferenzenXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonkopf_TransaktionXXX As New CHISDSFinVK_Bonkopf_TransaktionXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonkopf_TransaktionXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonkopf_TransaktionXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX As New CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX.cDatenbankName & ".DBF")

            Dim oDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX As New CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX(strKasse)
            If Not IO.File.Exists(IO.Path.Combine(strDateiPfad, oDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.cDatenbankName & ".DBF")) Then pruefeDBF.Add(oDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX.cDatenbankName & ".DBF")

        End Function

        ''' <summary>
        ''' Writes every row of one closing, and the order matters. Business cases must run before
        ''' vat.csv to collect the VAT keys, receipt heads before the other receipt tables to fill
        ''' listBonIDs, and receipt heads and TSE transactions before tse.csv to collect the TSE
        ''' IDs. Each file is requested through getStreamWriter even when its writer method adds no
        ''' row, so every CSV file exists with its header line.
        ''' </summary>
        Private Sub exportAusDSFinVK(ByRef DSFinVK_AbschlussXXX As CHISDSFinVK_AbschlussXXX, ByRef oDSFinVK_Export_Ergebnis As CDSFinVK_Export_Ergebnis)
            ' Z number as plain integer text for the Z_NR column; the first and last values below
            ' go through StrZero with width 6 for the zip name.
            m_strExport_ZNr = DSFinVK_AbschlussXXX.FeldZNrInt.ToString
            m_strExport_ZErstellung = getText4Export(DSFinVK_AbschlussXXX.FeldZErstellung)
            If m_strExport_ErstZNr = String.Empty Then
                m_strExport_ErstZNr = globale_Funktionen.StrZero(DSFinVK_AbschlussXXX.FeldZNrInt, 6)
            End If
            m_strExport_LetztZNr = globale_Funktionen.StrZero(DSFinVK_AbschlussXXX.FeldZNrInt, 6)

            Dim oStreamWriter As IO.StreamWriter
            oStreamWriter = getStreamWriter(Key_DSFinVK_AbschlussXXX)
            exportAusDSFinVK_AbschlussXXX(oStreamWriter, DSFinVK_AbschlussXXX, oDSFinVK_Export_Ergebnis, m_strInhaberFirmaNr)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Stamm_OrteXXX)
            exportAusDSFinVK_Stamm_OrteXXX(oStreamWriter, DSFinVK_AbschlussXXX.FeldFilialNr)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Stamm_KassenXXX)
            exportAusDSFinVK_Stamm_KassenXXX(oStreamWriter, DSFinVK_AbschlussXXX.FeldKasseNr, DSFinVK_AbschlussXXX.FeldZErstellungDate)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Stamm_TerminalsXXX)
            exportAusDSFinVK_Stamm_TerminalsXXX(oStreamWriter, "")  ' keine TerminalNr im DSFinVK-Abschluss
            oStreamWriter = getStreamWriter(Key_DSFinVK_Stamm_AgenturenXXX)
            exportAusDSFinVK_Stamm_AgenturenXXX(oStreamWriter, m_iAgenturID, DSFinVK_AbschlussXXX.FeldFirmaNr)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX)
            exportAusDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX(oStreamWriter, m_iAgenturID)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Abschluss_ZahlartenXXX)
            exportAusDSFinVK_Abschluss_ZahlartenXXX(oStreamWriter)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Abschluss_WaehrungenXXX)
            exportAusDSFinVK_Abschluss_WaehrungenXXX(oStreamWriter)

            ' The closing's receipt ID range bounds every receipt-level seek and loop. listBonIDs
            ' is created by exportAusDSFinVK_BonkopfXXX and then limits the other receipt tables
            ' to the heads actually written.
            Dim strBonIDStart As String = DSFinVK_AbschlussXXX.FeldZStartID.TrimEnd
            Dim strBonIDEnde As String = DSFinVK_AbschlussXXX.FeldZEndeID.TrimEnd
            Dim listBonIDs As List(Of String) = Nothing
            oStreamWriter = getStreamWriter(Key_DSFinVK_BonkopfXXX)
            exportAusDSFinVK_BonkopfXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs, oDSFinVK_Export_Ergebnis)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonkopf_AbrechnungskreisXXX)
            exportAusDSFinVK_Bonkopf_AbrechnungskreisXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonkopf_UmsatzsteuerXXX)
            exportAusDSFinVK_Bonkopf_UmsatzsteuerXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonkopf_ZahlartenXXX)
            exportAusDSFinVK_Bonkopf_ZahlartenXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)

            oStreamWriter = getStreamWriter(Key_DSFinVK_BonposXXX)
            exportAusDSFinVK_BonposXXX(oStreamWriter, m_iAgenturID, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonpos_UmsatzsteuerXXX)
            exportAusDSFinVK_Bonpos_UmsatzsteuerXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonpos_PreisfindungXXX)
            exportAusDSFinVK_Bonpos_PreisfindungXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonpos_ZusatzinfoXXX)
            exportAusDSFinVK_Bonpos_ZusatzinfoXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bon_ReferenzenXXX)
            exportAusDSFinVK_Bon_ReferenzenXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Bonkopf_TransaktionXXX)
            exportAusDSFinVK_Bonkopf_TransaktionenXXX(oStreamWriter, strBonIDStart, strBonIDEnde, listBonIDs)

            ' Written last, because both lists are complete only after the business cases, receipt
            ' heads and TSE transactions of this closing.
            oStreamWriter = getStreamWriter(Key_DSFinVK_Stamm_UmsatzsteuerXXX)
            exportAusDSFinVK_Stamm_UmsatzsteuerXXX(oStreamWriter)
            oStreamWriter = getStreamWriter(Key_DSFinVK_Stamm_TSEXXX)
            exportAusDSFinVK_Stamm_TSEXXX(oStreamWriter)
        End Sub

        ''' <summary>
        ''' Writes one cashpointclosing.csv row of 16 columns in header order and counts the closing
        ''' in the result under its creation stamp.
        ''' </summary>
        Private Sub exportAusDSFinVK_AbschlussXXX(ByRef sw As IO.StreamWriter, ByRef DSFinVK_AbschlussXXX As CHISDSFinVK_AbschlussXXX, ByRef oDSFinVK_Export_Ergebnis As CDSFinVK_Export_Ergebnis, ByVal strInhaberFirmaNr As String)

            Dim strInhaberFirmaName As String = "", strInhaberFirmaStrasse As String = "", strInhaberFirmaPLZ As String = "", strInhaberFirmaOrt As String = "", strInhaberFirmaLand As String = "", strInhaberFirmaStNr As String = "", strInhaberFirmaUStID As String = ""
            oDSFinVK_Export_Ergebnis.addiereAbschluss(m_strExport_ZErstellung, DSFinVK_AbschlussXXX.FeldZNrInt)

            ' Without an owner number the owner data come from the historic company record valid
            ' for this Z number. In agency mode they come from the current company master instead,
            ' with the country passed through getLand_ISO3166_ALPHA3. When the lookup fails, the
            ' seven owner columns are written empty.
            If strInhaberFirmaNr = String.Empty Then
                Dim oDSFinVK_Historie_FirmenXXX As CHISDSFinVK_Historie_FirmenXXX = CType(getDatenbank(Key_DSFinVK_Historie_FirmenXXX), CHISDSFinVK_Historie_FirmenXXX)
                If oDSFinVK_Historie_FirmenXXX.SucheHistorieFirma(m_iSuche_ZNr, DSFinVK_AbschlussXXX.FeldFirmaNr) Then
                    strInhaberFirmaName = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldName)
                    strInhaberFirmaStrasse = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldStrasse)
                    strInhaberFirmaPLZ = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldPLZ)
                    strInhaberFirmaOrt = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldOrt)
                    strInhaberFirmaLand = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldLand)
                    strInhaberFirmaStNr = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldSteuernummer)
                    strInhaberFirmaUStID = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldUstID)
                End If
            Else
                Dim oHIS_Firmen As CHISFirmen = CType(getDatenbank(Key_HIS_Firmen), CHISFirmen)
                If oHIS_Firmen.SucheFirma(strInhaberFirmaNr) Then
                    strInhaberFirmaName = getText4Export(oHIS_Firmen.FeldName1)
                    strInhaberFirmaStrasse = getText4Export(oHIS_Firmen.FeldStrasse)
                    strInhaberFirmaPLZ = getText4Export(oHIS_Firmen.FeldPLZ)
                    strInhaberFirmaOrt = getText4Export(oHIS_Firmen.FeldOrt)
                    strInhaberFirmaLand = getText4Export(DSFinVK.getLand_ISO3166_ALPHA3(oHIS_Firmen.FeldLand, m_strDateiPfadHIS, True, True, True))
                    strInhaberFirmaStNr = getText4Export(oHIS_Firmen.FeldSteuernummer)
                    strInhaberFirmaUStID = getText4Export(oHIS_Firmen.FeldUStID)
                End If
            End If

            Dim strEintrag As String = ""
            strEintrag &= m_strZKasseID & ";"
            strEintrag &= m_strExport_ZErstellung & ";"
            strEintrag &= m_strExport_ZNr & ";"
            strEintrag &= getText4Export(DSFinVK_AbschlussXXX.FeldBuchungstag) & ";"
            strEintrag &= getText4Export(DSFinVK_AbschlussXXX.FeldTaxonomieVersion) & ";"
            strEintrag &= getText4Export(DSFinVK_AbschlussXXX.FeldZStartID) & ";"
            strEintrag &= getText4Export(DSFinVK_AbschlussXXX.FeldZEndeID) & ";"
            strEintrag &= strInhaberFirmaName & ";"
            strEintrag &= strInhaberFirmaStrasse & ";"
            strEintrag &= strInhaberFirmaPLZ & ";"
            strEintrag &= strInhaberFirmaOrt & ";"
            strEintrag &= strInhaberFirmaLand & ";"
            strEintrag &= strInhaberFirmaStNr & ";"
            strEintrag &= strInhaberFirmaUStID & ";"
            ' Total payments and cash payments, each with two decimals and a decimal comma.
            strEintrag &= formatNumber4Export(DSFinVK_AbschlussXXX.FeldZahlungen, 2) & ";"
            strEintrag &= formatNumber4Export(DSFinVK_AbschlussXXX.FeldBarzahlungen, 2)

            sw.WriteLine(strEintrag)

        End Sub

        ''' <summary>
        ''' Writes one location.csv row from the historic branch record for this Z number. If no
        ''' record is found, the six location columns stay empty but the row is still written.
        ''' </summary>
        Private Sub exportAusDSFinVK_Stamm_OrteXXX(ByRef sw As IO.StreamWriter, ByVal strFilialNr As String)

            Dim strFilialName As String = "", strFilialStrasse As String = "", strFilialPLZ As String = "", strFilialOrt As String = "", strFilialLand As String = "", strFilialUStID As String = ""

            Dim oDSFinVK_Historie_FilialenXXX As CHISDSFinVK_Historie_FilialenXXX = CType(getDatenbank(Key_DSFinVK_Historie_FilialenXXX), CHISDSFinVK_Historie_FilialenXXX)
            If oDSFinVK_Historie_FilialenXXX.SucheHistorieFiliale(m_iSuche_ZNr, strFilialNr) Then
                strFilialName = getText4Export(oDSFinVK_Historie_FilialenXXX.FeldName)
                strFilialStrasse = getText4Export(oDSFinVK_Historie_FilialenXXX.FeldStrasse)
                strFilialPLZ = getText4Export(oDSFinVK_Historie_FilialenXXX.FeldPLZ)
                strFilialOrt = getText4Export(oDSFinVK_Historie_FilialenXXX.FeldOrt)
                strFilialLand = getText4Export(oDSFinVK_Historie_FilialenXXX.FeldLand)
                strFilialUStID = getText4Export(oDSFinVK_Historie_FilialenXXX.FeldUstID)
            End If


            Dim strEintrag As String = ""
            strEintrag &= m_strZKasseID & ";"
            strEintrag &= m_strExport_ZErstellung & ";"
            strEintrag &= m_strExport_ZNr & ";"
            strEintrag &= strFilialName & ";"
            strEintrag &= strFilialStrasse & ";"
            strEintrag &= strFilialPLZ & ";"
            strEintrag &= strFilialOrt & ";"
            strEintrag &= strFilialLand & ";"
            strEintrag &= strFilialUStID

            sw.WriteLine(strEintrag)

        End Sub

        ''' <summary>
        ''' Writes one cashregister.csv row from the historic register record for this Z number;
        ''' dtZErstellung decides the brand and model rule. Without a history hit all seven data
        ''' columns, including the VAT flag, are written empty.
        ''' </summary>
        Private Sub exportAusDSFinVK_Stamm_KassenXXX(ByRef sw As IO.StreamWriter, ByVal strKasseNr As String, ByVal dtZErstellung As DateTime)

            Dim strKassenBrand As String = "", strKassenModell As String = "", strKassenSerienNummer As String = "", strKassenSWBrand As String = "", strKassenSWVersion As String = "", strKassenBasisWaehrungsCode As String = "", strKassenUSTKeineZuordnung As String = ""
            Dim oDSFinVK_Historie_KassenXXX As CHISDSFinVK_Historie_KassenXXX = CType(getDatenbank(Key_DSFinVK_Historie_KassenXXX), CHISDSFinVK_Historie_KassenXXX)
            If oDSFinVK_Historie_KassenXXX.SucheHistorieKasse(m_iSuche_ZNr, strKasseNr) Then
                ' For closings created in or after the year of this check, the brand column gets a
                ' fixed name and the model column joins the stored brand and model; earlier
                ' closings keep both fields as stored.
                If dtZErstellung.Year >= 2025 Then
                    'Solange keine Zertifizierung der Hersteller erfolgt ist, zwingende Pflichtangaben nach V2.3 ab 01.01.2025
                    strKassenBrand = "Muster Kassentechnik AG"
                    ' Brand ABC and model K 200 give ABC K 200; a joined text of 60 characters
                    ' keeps only its first 50.
                    strKassenModell = getText4Export(oDSFinVK_Historie_KassenXXX.FeldBrand.Trim & " " & oDSFinVK_Historie_KassenXXX.FeldModell.Trim)
                    If strKassenModell.Length > 50 Then strKassenModell = strKassenModell.Substring(0, 50)
                Else
                    strKassenBrand = getText4Export(oDSFinVK_Historie_KassenXXX.FeldBrand)
                    strKassenModell = getText4Export(oDSFinVK_Historie_KassenXXX.FeldModell)
                End If
                strKassenSerienNummer = getText4Export(oDSFinVK_Historie_KassenXXX.FeldSerienNr)
                strKassenSWBrand = getText4Export(oDSFinVK_Historie_KassenXXX.FeldSWBrand)
                strKassenSWVersion = getText4Export(oDSFinVK_Historie_KassenXXX.FeldSWVersion)
                strKassenBasisWaehrungsCode = getText4Export(oDSFinVK_Historie_KassenXXX.FeldBasisWaehrung)
                strKassenUSTKeineZuordnung = "1"  'Pflichtangabe (1=Belege ohne Anzeige ohne Umsatzsteuerbetrag gem. § 14a Abs. 2 Satz 3 bzw. Abs. 5 Satz 3 UStG bzw. § 33 Satz 1 UStDV)
            End If


            Dim strEintrag As String = ""
            strEintrag &= m_strZKasseID & ";"
            strEintrag &= m_strExport_ZErstellung & ";"
            strEintrag &= m_strExport_ZNr & ";"
            strEintrag &= strKassenBrand & ";"
            strEintrag &= strKassenModell & ";"
            strEintrag &= strKassenSerienNummer & ";"
            strEintrag &= strKassenSWBrand & ";"
            strEintrag &= strKassenSWVersion & ";"
            strEintrag &= strKassenBasisWaehrungsCode & ";"
            strEintrag &= strKassenUSTKeineZuordnung

            sw.WriteLine(strEintrag)

        End Sub

        Private Sub exportAusDSFinVK_Stamm_TerminalsXXX(ByRef sw As IO.StreamWriter, ByVal strTerminalID As String)
        End Sub


        ''' <summary>
        ''' Writes the pa.csv row only in agency mode; with iAgenturID 0 the file keeps just its
        ''' header. The partner data come from the historic company record for this Z number and the
        ''' closing's company number.
        ''' </summary>
        Private Sub exportAusDSFinVK_Stamm_AgenturenXXX(ByRef sw As IO.StreamWriter, ByVal iAgenturID As Integer, ByVal strFirmaNr As String)
            If iAgenturID <= 0 Then Return

            Dim strVertragspartnerName As String = "", strVertragspartnerStrasse As String = "", strVertragspartnerPLZ As String = "", strVertragspartnerOrt As String = "", strVertragspartnerLand As String = "", strVertragspartnerStNr As String = "", strVertragspartnerUStID As String = ""

            Dim oDSFinVK_Historie_FirmenXXX As CHISDSFinVK_Historie_FirmenXXX = CType(getDatenbank(Key_DSFinVK_Historie_FirmenXXX), CHISDSFinVK_Historie_FirmenXXX)
            If oDSFinVK_Historie_FirmenXXX.SucheHistorieFirma(m_iSuche_ZNr, strFirmaNr) Then
                strVertragspartnerName = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldName)
                strVertragspartnerStrasse = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldStrasse)
                strVertragspartnerPLZ = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldPLZ)
                strVertragspartnerOrt = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldOrt)
                strVertragspartnerLand = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldLand)
                strVertragspartnerStNr = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldSteuernummer)
                strVertragspartnerUStID = getText4Export(oDSFinVK_Historie_FirmenXXX.FeldUstID)
            End If

            Dim strEintrag As String = ""
            strEintrag &= m_strZKasseID & ";"
            strEintrag &= m_strExport_ZErstellung & ";"
            strEintrag &= m_strExport_ZNr & ";"
            strEintrag &= iAgenturID.ToString & ";"
            strEintrag &= strVertragspartnerName & ";"
            strEintrag &= strVertragspartnerStrasse & ";"
            strEintrag &= strVertragspartnerPLZ & ";"
            strEintrag &= strVertragspartnerOrt & ";"
            strEintrag &= strVertragspartnerLand & ";"
            strEintrag &= strVertragspartnerStNr & ";"
            strEintrag &= strVertragspartnerUStID

            sw.WriteLine(strEintrag)

        End Sub

        ''' <summary>
        ''' Writes one vat.csv row per VAT key collected from this closing's business cases, in
        ''' ascending key order. A key without a history record gets rate 0,00 and an empty
        ''' description.
        ''' </summary>
        Private Sub exportAusDSFinVK_Stamm_UmsatzsteuerXXX(ByRef sw As IO.StreamWriter)

            m_listExport_UStSchluessel.Sort()
            For Each iUStSchluessel As Integer In m_listExport_UStSchluessel
                Dim dUStSatz As Double = 0.0#
                Dim strUStBez As String = ""

                Dim oDSFinVK_Historie_UmsatzsteuerXXX As CHISDSFinVK_Historie_UmsatzsteuerXXX = CType(getDatenbank(Key_DSFinVK_Historie_UmsatzsteuerXXX), CHISDSFinVK_Historie_UmsatzsteuerXXX)
                If oDSFinVK_Historie_UmsatzsteuerXXX.SucheHistorieUmsatzsteuer(m_iSuche_ZNr, iUStSchluessel) Then
                    dUStSatz = oDSFinVK_Historie_UmsatzsteuerXXX.FeldSatz
                    strUStBez = getText4Export(oDSFinVK_Historie_UmsatzsteuerXXX.FeldBeschreibung)
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= iUStSchluessel.ToString & ";"
                strEintrag &= formatNumber4Export(dUStSatz, 2) & ";"
                strEintrag &= strUStBez

                sw.WriteLine(strEintrag)
            Next
        End Sub

        ''' <summary>
        ''' Writes one tse.csv row per collected TSE ID, in ascending order. The history is looked
        ''' up by m_strZNrEnde, the end receipt ID, rather than by Z number; a miss leaves the seven
        ''' data columns empty.
        ''' </summary>
        Private Sub exportAusDSFinVK_Stamm_TSEXXX(ByRef sw As IO.StreamWriter)
            m_listExport_TSEID.Sort()
            For Each iTSEID As UShort In m_listExport_TSEID
                Dim strSerialNumberOctet As String = ""
                Dim strSignaturAlgorithmus As String = ""
                Dim strZeitformat As String = ""
                Dim strProccessDataEncodeing As String = ""
                Dim strPublicKey As String = ""
                Dim strZertifikat1 As String = ""
                Dim strZertifikat2 As String = ""

                Dim oDSFinVK_Historie_TSEXXX As CHISDSFinVK_Historie_TSEXXX = CType(getDatenbank(Key_DSFinVK_Historie_TSEXXX), CHISDSFinVK_Historie_TSEXXX)
                If oDSFinVK_Historie_TSEXXX.SucheHistorieTSE(m_strZNrEnde, iTSEID) Then
                    strSerialNumberOctet = getText4Export(oDSFinVK_Historie_TSEXXX.FeldSerienNrTSE_Octet)
                    strSignaturAlgorithmus = getText4Export(oDSFinVK_Historie_TSEXXX.FeldSignaturAlgorithmus)
                    strZeitformat = getText4Export(oDSFinVK_Historie_TSEXXX.FeldZeitformat)
                    strProccessDataEncodeing = getText4Export(oDSFinVK_Historie_TSEXXX.FeldProccessDataEncoding)
                    strPublicKey = getText4Export(oDSFinVK_Historie_TSEXXX.FeldPublicKey)
                    strZertifikat1 = getText4Export(oDSFinVK_Historie_TSEXXX.FeldZertifikat1)
                    strZertifikat2 = getText4Export(oDSFinVK_Historie_TSEXXX.FeldZertifikat2)
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= iTSEID.ToString & ";"
                strEintrag &= strSerialNumberOctet & ";"
                strEintrag &= strSignaturAlgorithmus & ";"
                strEintrag &= strZeitformat & ";"
                strEintrag &= strProccessDataEncodeing & ";"
                strEintrag &= strPublicKey & ";"
                strEintrag &= strZertifikat1 & ";"
                strEintrag &= strZertifikat2

                sw.WriteLine(strEintrag)
            Next
        End Sub


        ''' <summary>
        ''' Writes the businesscases.csv rows of this closing. After SucheAbschluss it reads on
        ''' while a row's Z number text equals that of the first row found, so a failed seek writes
        ''' nothing. Amounts carry five decimals.
        ''' </summary>
        Private Sub exportAusDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX(ByRef sw As IO.StreamWriter, ByVal iAgenturID As Integer)
            Dim oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX As CHISDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX = CType(getDatenbank(Key_DSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX), CHISDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX)
            If Not oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.SucheAbschluss(m_iSuche_ZNr) Then Return

            Dim strOldZNr As String = oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldZNr
            Do Until oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.EOF OrElse oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldZNr <> strOldZNr
                ' Contains before Add keeps each key once, so vat.csv gets no duplicate rows.
                If Not m_listExport_UStSchluessel.Contains(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldUStSchluesselInt) Then m_listExport_UStSchluessel.Add(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldUStSchluesselInt)
                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldGeschaeftsvorfallTyp) & ";"
                strEintrag &= getText4Export(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldGeschaeftsvorfallName) & ";"
                strEintrag &= iAgenturID.ToString & ";"
                strEintrag &= oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldUStSchluesselInt.ToString & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldUmsatzBrutto, 5) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldUmsatzNetto, 5) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.FeldUmsatzsteuer, 5)


                sw.WriteLine(strEintrag)
                oDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX.Skip(1)
            Loop
        End Sub

        ''' <summary>
        ''' Writes the payment.csv rows of this closing, reading on while the Z number text matches
        ''' the first row found; a failed seek writes nothing.
        ''' </summary>
        Private Sub exportAusDSFinVK_Abschluss_ZahlartenXXX(ByRef sw As IO.StreamWriter)
            Dim oDSFinVK_Abschluss_ZahlartenXXX As CHISDSFinVK_Abschluss_ZahlartenXXX = CType(getDatenbank(Key_DSFinVK_Abschluss_ZahlartenXXX), CHISDSFinVK_Abschluss_ZahlartenXXX)
            If Not oDSFinVK_Abschluss_ZahlartenXXX.SucheAbschluss(m_iSuche_ZNr) Then Return

            Dim strOldZNr As String = oDSFinVK_Abschluss_ZahlartenXXX.FeldZNr
            Do Until oDSFinVK_Abschluss_ZahlartenXXX.EOF OrElse oDSFinVK_Abschluss_ZahlartenXXX.FeldZNr <> strOldZNr
                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Abschluss_ZahlartenXXX.FeldZahlartTyp) & ";"
                strEintrag &= getText4Export(oDSFinVK_Abschluss_ZahlartenXXX.FeldZahlartName) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Abschluss_ZahlartenXXX.FeldBetrag, 2)

                sw.WriteLine(strEintrag)
                oDSFinVK_Abschluss_ZahlartenXXX.Skip(1)
            Loop
        End Sub

        ''' <summary>
        ''' Writes the cash_per_currency.csv rows of this closing, reading the same run of equal Z
        ''' numbers as the payment rows.
        ''' </summary>
        Private Sub exportAusDSFinVK_Abschluss_WaehrungenXXX(ByRef sw As IO.StreamWriter)

            Dim oDSFinVK_Abschluss_WaehrungenXXX As CHISDSFinVK_Abschluss_WaehrungenXXX = CType(getDatenbank(Key_DSFinVK_Abschluss_WaehrungenXXX), CHISDSFinVK_Abschluss_WaehrungenXXX)
            If Not oDSFinVK_Abschluss_WaehrungenXXX.SucheAbschluss(m_iSuche_ZNr) Then Return

            Dim strOldZNr As String = oDSFinVK_Abschluss_WaehrungenXXX.FeldZNr
            Do Until oDSFinVK_Abschluss_WaehrungenXXX.EOF OrElse oDSFinVK_Abschluss_WaehrungenXXX.FeldZNr <> strOldZNr
                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Abschluss_WaehrungenXXX.FeldWaehrung) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Abschluss_WaehrungenXXX.FeldBetragWaehrung, 2)

                sw.WriteLine(strEintrag)
                oDSFinVK_Abschluss_WaehrungenXXX.Skip(1)
            Loop

        End Sub

        ''' <summary>
        ''' Writes transactions.csv rows for the receipts from strBonIDStart to strBonIDEnde, fills
        ''' listBonIDs, counts each receipt in the result and collects TSE IDs. listBonIDs is
        ''' replaced by a new list before the seek, so the caller always gets a list. When the seek
        ''' fails that list is empty, and the later receipt tables then skip every row.
        ''' </summary>
        Private Sub exportAusDSFinVK_BonkopfXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByRef listBonIDs As List(Of String), ByRef oDSFinVK_Export_Ergebnis As CDSFinVK_Export_Ergebnis)
            listBonIDs = New List(Of String)

            Dim oDSFinVK_BonkopfXXX As CHISDSFinVK_BonkopfXXX = CType(getDatenbank(Key_DSFinVK_BonkopfXXX), CHISDSFinVK_BonkopfXXX)
            If Not oDSFinVK_BonkopfXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            ' The range ends at the first trimmed ID that sorts after the end ID as text, so the
            ' loop relies on the seek leaving the rows in ID order.
            Do Until oDSFinVK_BonkopfXXX.EOF OrElse oDSFinVK_BonkopfXXX.FeldBonID.TrimEnd > strBonIDEnde
                listBonIDs.Add(oDSFinVK_BonkopfXXX.FeldBonID.TrimEnd)
                ' The receipt is counted under its start stamp, which ListeneintragDatumUndSumme
                ' turns into the day key.
                oDSFinVK_Export_Ergebnis.addiereBeleg(oDSFinVK_BonkopfXXX.FeldBonStart.TrimEnd, oDSFinVK_BonkopfXXX.FeldBonID.TrimEnd)
                ' TSE ID 0 is not collected, and each ID is added only once.
                If oDSFinVK_BonkopfXXX.FeldTSEIDInt > 0 AndAlso Not m_listExport_TSEID.Contains(oDSFinVK_BonkopfXXX.FeldTSEIDInt) Then m_listExport_TSEID.Add(oDSFinVK_BonkopfXXX.FeldTSEIDInt)
                Dim iPersonalNr As Integer = oDSFinVK_BonkopfXXX.FeldPersonalNrInt
                Dim strPersonalnName As String = ""
                ' Personnel and customer history are looked up by receipt ID, so the name valid at
                ' that receipt is written. Personnel number 0 or an empty customer number skips
                ' the lookup and leaves those columns empty.
                If iPersonalNr > 0 Then
                    Dim oDSFinVK_Historie_PersonalXXX As CHISDSFinVK_Historie_PersonalXXX = CType(getDatenbank(Key_DSFinVK_Historie_PersonalXXX), CHISDSFinVK_Historie_PersonalXXX)
                    If oDSFinVK_Historie_PersonalXXX.SucheHistoriePersonal(oDSFinVK_BonkopfXXX.FeldBonID.TrimEnd, iPersonalNr) Then
                        strPersonalnName = getText4Export(oDSFinVK_Historie_PersonalXXX.FeldName)
                    End If
                End If

                Dim strKundenName As String = ""
                Dim strKundenNr As String = oDSFinVK_BonkopfXXX.FeldKundNr.TrimEnd
                Dim strKundenTyp As String = "", strKundenStrasse As String = "", strKundenPLZ As String = "", strKundenOrt As String = "", strKundenLand As String = "", strKundenUStID As String = ""
                If strKundenNr <> String.Empty Then
                    Dim oDSFinVK_Historie_KundenXXX As CHISDSFinVK_Historie_KundenXXX = CType(getDatenbank(Key_DSFinVK_Historie_KundenXXX), CHISDSFinVK_Historie_KundenXXX)
                    If oDSFinVK_Historie_KundenXXX.SucheHistorieKunde(oDSFinVK_BonkopfXXX.FeldBonID.TrimEnd, strKundenNr) Then
                        strKundenName = getText4Export(oDSFinVK_Historie_KundenXXX.FeldName)
                        strKundenTyp = getText4Export(oDSFinVK_Historie_KundenXXX.FeldTyp)
                        strKundenStrasse = getText4Export(oDSFinVK_Historie_KundenXXX.FeldStrasse)
                        strKundenPLZ = getText4Export(oDSFinVK_Historie_KundenXXX.FeldPLZ)
                        strKundenOrt = getText4Export(oDSFinVK_Historie_KundenXXX.FeldOrt)
                        strKundenLand = getText4Export(oDSFinVK_Historie_KundenXXX.FeldLand)
                        strKundenUStID = getText4Export(oDSFinVK_Historie_KundenXXX.FeldUstId)
                    End If
                End If

                Dim strBonNotiz As String = ""
                Dim oDSFinVK_Bonkopf_BonNotizXXX As CHISDSFinVK_Bonkopf_BonNotizXXX = CType(getDatenbank(Key_DSFinVK_Bonkopf_BonNotizXXX), CHISDSFinVK_Bonkopf_BonNotizXXX)
                If oDSFinVK_Bonkopf_BonNotizXXX.SucheBonID(oDSFinVK_BonkopfXXX.FeldBonID.TrimEnd) Then
                    strBonNotiz = getText4Export(oDSFinVK_Bonkopf_BonNotizXXX.FeldBonNotiz)
                End If


                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldBonID) & ";"
                strEintrag &= oDSFinVK_BonkopfXXX.FeldBonNr.ToString & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldBonTyp) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldBonName) & ";"
                ' Empty TERMINAL_ID column; the row must keep the 23 columns of the header, or
                ' every later value shifts under the wrong name.
                strEintrag &= ";" ' Seit Version 2.0
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldBonStorno) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldBonStart) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldBonEnde) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldPersonalNr) & ";"
                strEintrag &= strPersonalnName & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_BonkopfXXX.FeldUmsatzBrutto, 2) & ";"
                strEintrag &= strKundenName & ";"
                strEintrag &= getText4Export(oDSFinVK_BonkopfXXX.FeldKundNr) & ";"
                strEintrag &= strKundenTyp & ";"
                strEintrag &= strKundenStrasse & ";"
                strEintrag &= strKundenPLZ & ";"
                strEintrag &= strKundenOrt & ";"
                strEintrag &= strKundenLand & ";"
                strEintrag &= strKundenUStID & ";"
                strEintrag &= strBonNotiz

                sw.WriteLine(strEintrag)
                oDSFinVK_BonkopfXXX.Skip(1)
            Loop

        End Sub

        Private Sub exportAusDSFinVK_Bonkopf_AbrechnungskreisXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            'aktuell: keine Daten -> keine Tabelle
        End Sub

        ''' <summary>
        ''' Writes transactions_vat.csv rows in the receipt ID range and skips rows whose receipt is
        ''' missing from listBonIDs. The skip branch must advance the cursor before Continue, or the
        ''' loop would read the same row again.
        ''' </summary>
        Private Sub exportAusDSFinVK_Bonkopf_UmsatzsteuerXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_Bonkopf_UmsatzsteuerXXX As CHISDSFinVK_Bonkopf_UmsatzsteuerXXX = CType(getDatenbank(Key_DSFinVK_Bonkopf_UmsatzsteuerXXX), CHISDSFinVK_Bonkopf_UmsatzsteuerXXX)
            If Not oDSFinVK_Bonkopf_UmsatzsteuerXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            Do Until oDSFinVK_Bonkopf_UmsatzsteuerXXX.EOF OrElse oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldBonID.TrimEnd > strBonIDEnde
                If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldBonID.TrimEnd) Then
                    oDSFinVK_Bonkopf_UmsatzsteuerXXX.Skip(1)
                    Continue Do
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldBonID) & ";"
                strEintrag &= oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldUStSchluesselInt.ToString & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldUmsatzBrutto, 2) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldUmsatzNetto, 2) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonkopf_UmsatzsteuerXXX.FeldUmsatzsteuer, 2)

                sw.WriteLine(strEintrag)
                oDSFinVK_Bonkopf_UmsatzsteuerXXX.Skip(1)
            Loop
        End Sub

        ''' <summary>
        ''' Writes datapayment.csv rows with the same range and filter as the VAT rows; both the
        ''' currency amount and the base amount carry two decimals.
        ''' </summary>
        Private Sub exportAusDSFinVK_Bonkopf_ZahlartenXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_Bonkopf_ZahlartenXXX As CHISDSFinVK_Bonkopf_ZahlartenXXX = CType(getDatenbank(Key_DSFinVK_Bonkopf_ZahlartenXXX), CHISDSFinVK_Bonkopf_ZahlartenXXX)
            If Not oDSFinVK_Bonkopf_ZahlartenXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            Do Until oDSFinVK_Bonkopf_ZahlartenXXX.EOF OrElse oDSFinVK_Bonkopf_ZahlartenXXX.FeldBonID.TrimEnd > strBonIDEnde
                If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_Bonkopf_ZahlartenXXX.FeldBonID.TrimEnd) Then
                    oDSFinVK_Bonkopf_ZahlartenXXX.Skip(1)
                    Continue Do
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonkopf_ZahlartenXXX.FeldBonID) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonkopf_ZahlartenXXX.FeldZahlartTyp) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonkopf_ZahlartenXXX.FeldZahlartName) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonkopf_ZahlartenXXX.FeldWaehrung) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonkopf_ZahlartenXXX.FeldBetragWaehrung, 2) & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonkopf_ZahlartenXXX.FeldBetrag, 2)

                sw.WriteLine(strEintrag)
                oDSFinVK_Bonkopf_ZahlartenXXX.Skip(1)
            Loop
        End Sub

        ''' <summary>
        ''' Writes lines.csv rows with the same range and filter. The item fields are declared once
        ''' outside the loop and reset for each row, so a line without history never inherits values
        ''' from the line before.
        ''' </summary>
        Private Sub exportAusDSFinVK_BonposXXX(ByRef sw As IO.StreamWriter, ByVal iAgenturID As Integer, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_BonposXXX As CHISDSFinVK_BonposXXX = CType(getDatenbank(Key_DSFinVK_BonposXXX), CHISDSFinVK_BonposXXX)
            If Not oDSFinVK_BonposXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            Dim strArtikelNr As String = ""
            Dim strGTIN As String = ""
            Dim strWarengruppenID As String = ""
            Dim strWarengruppenName As String = ""
            Dim dFaktor As Double = 1.0#
            Dim strEinheit As String = ""
            Dim dMenge As Double = 0.0#
            Dim dStkBr As Double = 0.0#
            Do Until oDSFinVK_BonposXXX.EOF OrElse oDSFinVK_BonposXXX.FeldBonID.TrimEnd > strBonIDEnde
                If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_BonposXXX.FeldBonID.TrimEnd) Then
                    oDSFinVK_BonposXXX.Skip(1)
                    Continue Do
                End If

                ' The article number starts as the one DSFinVK_Bonpos_ARTIKELTEXT2ART_NR takes
                ' from the article text, cut to 50 characters. It is replaced by the historic
                ' article number when an internal article number is set and its history at this
                ' receipt and size position is found.
                strArtikelNr = getText4Export(DSFinVK.DSFinVK_Bonpos_ARTIKELTEXT2ART_NR(oDSFinVK_BonposXXX.FeldArtikelText.TrimEnd))
                If strArtikelNr.Length > 50 Then strArtikelNr = strArtikelNr.Substring(0, 50) '  DSFinV-K Bonpos_ArtikelText max 50 Zeichen
                strGTIN = ""
                strWarengruppenID = ""
                strWarengruppenName = ""
                dFaktor = 1.0#
                strEinheit = ""
                If oDSFinVK_BonposXXX.FeldIArtNr.TrimEnd <> String.Empty Then
                    Dim oDSFinVK_Historie_ArtikelXXX As CHISDSFinVK_Historie_ArtikelXXX = CType(getDatenbank(Key_DSFinVK_Historie_ArtikelXXX), CHISDSFinVK_Historie_ArtikelXXX)
                    If oDSFinVK_Historie_ArtikelXXX.SucheHistorieArtikel(oDSFinVK_BonposXXX.FeldBonID.TrimEnd, oDSFinVK_BonposXXX.FeldIArtNr.TrimEnd, oDSFinVK_BonposXXX.FeldGroessePosInt) Then
                        strArtikelNr = getText4Export(oDSFinVK_Historie_ArtikelXXX.FeldArtikelNr)
                        strGTIN = getText4Export(oDSFinVK_Historie_ArtikelXXX.FeldGTIN)
                        strWarengruppenID = getText4Export(oDSFinVK_Historie_ArtikelXXX.FeldWarengruppeNr)
                        strWarengruppenName = getText4Export(oDSFinVK_Historie_ArtikelXXX.FeldWarengruppeName)
                        dFaktor = 1.0#  ' -> vorerst keine Angabe in DSFinV-K-Spezifikation -> = 1.0# setzen
                        strEinheit = ""
                    End If
                End If

                dMenge = oDSFinVK_BonposXXX.FeldMenge
                dStkBr = oDSFinVK_BonposXXX.FeldStueckBrutto

                ' A zero quantity with a positive unit price is derived from the line's VAT gross:
                ' gross 7,50 at unit price 2,50 gives 3, written as 3,000. Without a matching VAT
                ' line the quantity stays 0.
                If dMenge = 0.0# AndAlso dStkBr > 0 Then
                    'hier: Menge nicht angegeben ->  die Menge aus Umsatzbrutto und Stückbrutto errechnen
                    Dim oDSFinVK_Bonpos_UmsatzsteuerXXX As CHISDSFinVK_Bonpos_UmsatzsteuerXXX = CType(getDatenbank(Key_DSFinVK_Bonpos_UmsatzsteuerXXX), CHISDSFinVK_Bonpos_UmsatzsteuerXXX)
                    If oDSFinVK_Bonpos_UmsatzsteuerXXX.SuchePosZeile(oDSFinVK_BonposXXX.FeldBonID, oDSFinVK_BonposXXX.FeldPosZeileInt) Then
                        dMenge = oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldUmsatzBrutto / dStkBr
                    End If
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_BonposXXX.FeldBonID) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonposXXX.FeldPosZeile) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonposXXX.FeldGutscheinNr) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonposXXX.FeldArtikelText) & ";"
                ' Empty POS_TERMINAL_ID, then INHAUS and P_STORNO as 0. lines.csv has 21 columns,
                ' and these fillers keep the later values under the right header names.
                strEintrag &= ";" ' entfällt seit V2.0
                strEintrag &= getText4Export(oDSFinVK_BonposXXX.FeldGeschaeftsvorfallTyp) & ";"
                strEintrag &= getText4Export(oDSFinVK_BonposXXX.FeldGeschaeftsvorfallName) & ";"
                strEintrag &= "0;"  ' Seit Version 2.0
                strEintrag &= "0;"  ' entfällt seit V2.0, weggelassener Wert muss mit 0 interpretiert werden
                strEintrag &= iAgenturID.ToString & ";"
                strEintrag &= strArtikelNr & ";"
                strEintrag &= strGTIN & ";"
                strEintrag &= strWarengruppenID & ";"
                strEintrag &= strWarengruppenName & ";"
                strEintrag &= formatNumber4Export(dMenge, 3) & ";"
                strEintrag &= formatNumber4Export(dFaktor, 3) & ";"
                strEintrag &= strEinheit & ";"
                strEintrag &= formatNumber4Export(dStkBr, 2)

                sw.WriteLine(strEintrag)
                oDSFinVK_BonposXXX.Skip(1)
            Loop

        End Sub

        ''' <summary>
        ''' Writes lines_vat.csv rows with the same range and filter; only the gross amount is
        ''' filled.
        ''' </summary>
        Private Sub exportAusDSFinVK_Bonpos_UmsatzsteuerXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_Bonpos_UmsatzsteuerXXX As CHISDSFinVK_Bonpos_UmsatzsteuerXXX = CType(getDatenbank(Key_DSFinVK_Bonpos_UmsatzsteuerXXX), CHISDSFinVK_Bonpos_UmsatzsteuerXXX)
            If Not oDSFinVK_Bonpos_UmsatzsteuerXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            Do Until oDSFinVK_Bonpos_UmsatzsteuerXXX.EOF OrElse oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldBonID.TrimEnd > strBonIDEnde
                If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldBonID.TrimEnd) Then
                    oDSFinVK_Bonpos_UmsatzsteuerXXX.Skip(1)
                    Continue Do
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldBonID) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldPosZeile) & ";"
                strEintrag &= oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldUStSchluesselInt.ToString & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonpos_UmsatzsteuerXXX.FeldUmsatzBrutto, 2) & ";"
                ' The two fillers end the row in gross;; so POS_NETTO and POS_UST are present but
                ' empty.
                strEintrag &= ";"       ' entfällt seit V2.0
                strEintrag &= ""        ' entfällt seit V2.0

                sw.WriteLine(strEintrag)
                oDSFinVK_Bonpos_UmsatzsteuerXXX.Skip(1)
            Loop
        End Sub

        ''' <summary>
        ''' Writes itemamounts.csv rows with the same range and filter; the gross amount has five
        ''' decimals, and net and VAT are written as 0,00000.
        ''' </summary>
        Private Sub exportAusDSFinVK_Bonpos_PreisfindungXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_Bonpos_PreisfindungXXX As CHISDSFinVK_Bonpos_PreisfindungXXX = CType(getDatenbank(Key_DSFinVK_Bonpos_PreisfindungXXX), CHISDSFinVK_Bonpos_PreisfindungXXX)
            If Not oDSFinVK_Bonpos_PreisfindungXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            Do Until oDSFinVK_Bonpos_PreisfindungXXX.EOF OrElse oDSFinVK_Bonpos_PreisfindungXXX.FeldBonID.TrimEnd > strBonIDEnde
                If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_Bonpos_PreisfindungXXX.FeldBonID.TrimEnd) Then
                    oDSFinVK_Bonpos_PreisfindungXXX.Skip(1)
                    Continue Do
                End If
                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonpos_PreisfindungXXX.FeldBonID) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonpos_PreisfindungXXX.FeldPosZeile) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bonpos_PreisfindungXXX.FeldPreisfindungTyp) & ";"
                strEintrag &= oDSFinVK_Bonpos_PreisfindungXXX.FeldUStSchluesselInt.ToString() & ";"
                strEintrag &= formatNumber4Export(oDSFinVK_Bonpos_PreisfindungXXX.FeldUmsatzBrutto, 5) & ";"
                strEintrag &= formatNumber4Export(0, 5) & ";"                                               'Entfällt seit V1.1
                strEintrag &= formatNumber4Export(0, 5)                                                     'Entfällt seit V1.1

                sw.WriteLine(strEintrag)
                oDSFinVK_Bonpos_PreisfindungXXX.Skip(1)
            Loop
        End Sub

        Private Sub exportAusDSFinVK_Bonpos_ZusatzinfoXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            'aktuell: keine Daten -> keine Tabelle
        End Sub

        ''' <summary>
        ''' Writes references.csv rows with the same range and filter; empty references are written
        ''' as empty columns rather than zeros.
        ''' </summary>
        Private Sub exportAusDSFinVK_Bon_ReferenzenXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_Bon_ReferenzenXXX As CHISDSFinVK_Bon_ReferenzenXXX = CType(getDatenbank(Key_DSFinVK_Bon_ReferenzenXXX), CHISDSFinVK_Bon_ReferenzenXXX)
            If Not oDSFinVK_Bon_ReferenzenXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then Return

            Do Until oDSFinVK_Bon_ReferenzenXXX.EOF OrElse oDSFinVK_Bon_ReferenzenXXX.FeldBonID.TrimEnd > strBonIDEnde
                If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_Bon_ReferenzenXXX.FeldBonID.TrimEnd) Then
                    oDSFinVK_Bon_ReferenzenXXX.Skip(1)
                    Continue Do
                End If

                Dim strEintrag As String = ""
                strEintrag &= m_strZKasseID & ";"
                strEintrag &= m_strExport_ZErstellung & ";"
                strEintrag &= m_strExport_ZNr & ";"
                strEintrag &= getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldBonID) & ";"
                Dim strPosZeile As String = getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldPosZeile)
                ' A position made only of zeros counts as none: 000 becomes empty while 010 stays.
                If strPosZeile.Replace("0", "") = String.Empty Then strPosZeile = ""
                strEintrag &= strPosZeile & ";"
                strEintrag &= getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldReferenzTyp) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldReferenzName) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldReferenzDatum) & ";"
                strEintrag &= getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldReferenzZKasseID) & ";"
                ' A referenced Z number of 0 or below is written as an empty column.
                If oDSFinVK_Bon_ReferenzenXXX.FeldReferenzZNrInt > 0 Then
                    strEintrag &= oDSFinVK_Bon_ReferenzenXXX.FeldReferenzZNrInt.ToString & ";"
                Else
                    strEintrag &= ";"
                End If

                strEintrag &= getText4Export(oDSFinVK_Bon_ReferenzenXXX.FeldReferenzBonID)

                sw.WriteLine(strEintrag)
                oDSFinVK_Bon_ReferenzenXXX.Skip(1)
            Loop
        End Sub

        ''' <summary>
        ''' Writes transactions_tse.csv rows with the same range and filter and adds each TSE ID
        ''' above zero to m_listExport_TSEID, so a TSE used only in transactions still gets a
        ''' tse.csv row. The signature status is turned into text by
        ''' DSFinVK_Beleg_Signaturstatus2Text.
        ''' </summary>
        Private Sub exportAusDSFinVK_Bonkopf_TransaktionenXXX(ByRef sw As IO.StreamWriter, ByVal strBonIDStart As String, ByVal strBonIDEnde As String, ByVal listBonIDs As List(Of String))
            Dim oDSFinVK_Bonkopf_TransaktionXXX As CHISDSFinVK_Bonkopf_TransaktionXXX = CType(getDatenbank(Key_DSFinVK_Bonkopf_TransaktionXXX), CHISDSFinVK_Bonkopf_TransaktionXXX)
            If oDSFinVK_Bonkopf_TransaktionXXX.SucheBonID(strBonIDStart, strBonIDEnde) Then
                Do Until oDSFinVK_Bonkopf_TransaktionXXX.EOF OrElse oDSFinVK_Bonkopf_TransaktionXXX.FeldBonID.TrimEnd > strBonIDEnde
                    If listBonIDs IsNot Nothing AndAlso Not listBonIDs.Contains(oDSFinVK_Bonkopf_TransaktionXXX.FeldBonID.TrimEnd) Then
                        oDSFinVK_Bonkopf_TransaktionXXX.Skip(1)
                        Continue Do
                    End If

                    If oDSFinVK_Bonkopf_TransaktionXXX.FeldTSEIDInt > 0 AndAlso Not m_listExport_TSEID.Contains(oDSFinVK_Bonkopf_TransaktionXXX.FeldTSEIDInt) Then m_listExport_TSEID.Add(oDSFinVK_Bonkopf_TransaktionXXX.FeldTSEIDInt)

                    Dim strEintrag As String = ""
                    strEintrag &= m_strZKasseID & ";"
                    strEintrag &= m_strExport_ZErstellung & ";"
                    strEintrag &= m_strExport_ZNr & ";"
                    strEintrag &= getText4Export(oDSFinVK_Bonkopf_TransaktionXXX.FeldBonID) & ";"
                    strEintrag &= oDSFinVK_Bonkopf_TransaktionXXX.FeldTSEID.ToString & ";"
                    strEintrag &= oDSFinVK_Bonkopf_TransaktionXXX.FeldTransaktionNr.ToString & ";"
                    strEintrag &= getText4Export(oDSFinVK_Bonkopf_TransaktionXXX.FeldLogTimeStartUTC) & ";"
                    strEintrag &= getText4Export(oDSFinVK_Bonkopf_TransaktionXXX.FeldLogTimeEndeUTC) & ";"
                    strEintrag &= getText4Export(oDSFinVK_Bonkopf_TransaktionXXX.FeldProcessType) & ";"
                    strEintrag &= oDSFinVK_Bonkopf_TransaktionXXX.FeldSignaturzaehlerEnde.ToString & ";"
                    strEintrag &= getText4Export(oDSFinVK_Bonkopf_TransaktionXXX.FeldSignatur) & ";"
                    strEintrag &= getText4Export(DSFinVK.DSFinVK_Beleg_Signaturstatus2Text(oDSFinVK_Bonkopf_TransaktionXXX.FeldSignaturstatus)) & ";"
                    strEintrag &= getText4Export(oDSFinVK_Bonkopf_TransaktionXXX.FeldProcessData)

                    sw.WriteLine(strEintrag)
                    oDSFinVK_Bonkopf_TransaktionXXX.Skip(1)
                Loop
            End If
        End Sub

        Private Sub exportAusHISPOS()

        End Sub

        ''' <summary>
        ''' Returns the table for a key, creating and opening it on first use and caching it for the
        ''' rest of the run; keys without a table map to Nothing. The placeholder is added before
        ''' the Select, so the indexer assignments in each case set an existing entry.
        ''' </summary>
        Private Function getDatenbank(ByVal strKey As String) As CHISDatenbank
            If Not m_slistDatenbanken.ContainsKey(strKey) Then
                Dim DateiPfad As String = m_strDateiPfad
                m_slistDatenbanken.Add(strKey, Nothing)

                Select Case strKey
                    Case Key_HIS_Firmen
                        ' Only the company master is opened from the HIS path; every other table
                        ' uses the register data path.
                        DateiPfad = m_strDateiPfadHIS
                        m_slistDatenbanken(strKey) = New CHISFirmen(DateiPfad)

                    Case Key_HISPOS_AbschlussXXX
                        m_slistDatenbanken(strKey) = New CHISAbschlussXXX(m_strKasse)


#Region "DSFinVK-Records"
                    Case Key_DSFinVK_AbschlussXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_AbschlussXXX(m_strKasse)
                    Case Key_DSFinVK_Historie_FirmenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_FirmenXXX(m_strKasse)
                    Case Key_DSFinVK_Stamm_OrteXXX
                        'Daten aus CHISDSFinVK_Historie_FilialenXXX und CHISDSFinVK_Historie_FirmenXXX
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Historie_FilialenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_FilialenXXX(m_strKasse)
                    Case Key_DSFinVK_Stamm_KassenXXX
                        'Daten aus CHISDSFinVK_Historie_KassenXXX relevant
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Historie_KassenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_KassenXXX(m_strKasse)
                    Case Key_DSFinVK_Stamm_TerminalsXXX
                        ' -> in DSFinVK keine TerminalNr in Abschluss-Tabelle
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Stamm_AgenturenXXX
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Stamm_UmsatzsteuerXXX
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Historie_UmsatzsteuerXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_UmsatzsteuerXXX(m_strKasse)
                    Case Key_DSFinVK_Stamm_TSEXXX
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Historie_TSEXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_TSEXXX(m_strKasse)

                    Case Key_DSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX(m_strKasse)
                    Case Key_DSFinVK_Abschluss_ZahlartenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Abschluss_ZahlartenXXX(m_strKasse)
                    Case Key_DSFinVK_Abschluss_WaehrungenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Abschluss_WaehrungenXXX(m_strKasse)

                    Case Key_DSFinVK_BonkopfXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_BonkopfXXX(m_strKasse)
                    Case Key_DSFinVK_Historie_PersonalXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_PersonalXXX(m_strKasse)
                    Case Key_DSFinVK_Historie_KundenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_KundenXXX(m_strKasse)
                    Case Key_DSFinVK_Bonkopf_BonNotizXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonkopf_BonNotizXXX(m_strKasse)
                    Case Key_DSFinVK_Bonkopf_AbrechnungskreisXXX
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Bonkopf_UmsatzsteuerXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonkopf_UmsatzsteuerXXX(m_strKasse)
                    Case Key_DSFinVK_Bonkopf_ZahlartenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonkopf_ZahlartenXXX(m_strKasse)

                    Case Key_DSFinVK_BonposXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_BonposXXX(m_strKasse)
                    Case Key_DSFinVK_Historie_ArtikelXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Historie_ArtikelXXX(m_strKasse)
                    Case Key_DSFinVK_Bonpos_UmsatzsteuerXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonpos_UmsatzsteuerXXX(m_strKasse)
                    Case Key_DSFinVK_Bonpos_PreisfindungXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonpos_PreisfindungXXX(m_strKasse)
                    Case Key_DSFinVK_Bonpos_ZusatzinfoXXX
                        m_slistDatenbanken(strKey) = Nothing
                    Case Key_DSFinVK_Bon_ReferenzenXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bon_ReferenzenXXX(m_strKasse)
                    Case Key_DSFinVK_Bonkopf_TransaktionXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonkopf_TransaktionXXX(m_strKasse)
                    Case Key_DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX(m_strKasse)
                    Case Key_DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX
                        m_slistDatenbanken(strKey) = New CHISDSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX(m_strKasse)

#End Region

                    Case Else
                        m_slistDatenbanken(strKey) = Nothing
                End Select

                ' Each table is opened once and left open, so its cursor position survives between
                ' calls until closeDatenbanken closes them all.
                If m_slistDatenbanken(strKey) IsNot Nothing Then
                    'Datenbank sofort öffnen und offen lassen:
                    Call m_slistDatenbanken(strKey).OeffneDatei(True, DateiPfad, False, "", False)
                End If
            End If

            Return m_slistDatenbanken(strKey)
        End Function

        ''' <summary>
        ''' Returns the writer for a key, creating it on first use in the run folder and the current
        ''' subfolder. Keys without a file name get Nothing; every key exportAusDSFinVK requests has
        ''' one. The path is fixed when the writer is created, so it must be created after the
        ''' subfolder for the closing is set.
        ''' </summary>
        Private Function getStreamWriter(ByVal strKey As String) As IO.StreamWriter
            If Not m_slistStreamWriter.ContainsKey(strKey) Then
                m_slistStreamWriter.Add(strKey, Nothing)

                Dim strDateiName As String = ""
                Dim strColumns As String = ""
                Select Case strKey
                    Case Key_HIS_Firmen
                        strDateiName = ""
                        strColumns = ""
                    ' hier nicht relevant / nicht exportiert

                    Case Key_HISPOS_AbschlussXXX
                        strDateiName = ""
                        strColumns = ""
                    ' hier nicht relevant / nicht exportiert

#Region "DSFinVK-Records"
                    Case Key_DSFinVK_AbschlussXXX
                        strDateiName = "cashpointclosing.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR;Z_BUCHUNGSTAG;TAXONOMIE_VERSION;Z_START_ID;Z_ENDE_ID;NAME;STRASSE;PLZ;ORT;LAND;STNR;USTID;Z_SE_ZAHLUNGEN;Z_SE_BARZAHLUNGEN"
                    Case Key_DSFinVK_Historie_FirmenXXX
                        strDateiName = ""
                        strColumns = ""
                    Case Key_DSFinVK_Stamm_OrteXXX
                        strDateiName = "location.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR;LOC_NAME;LOC_STRASSE;LOC_PLZ;LOC_ORT;LOC_LAND;LOC_USTID"
                    Case Key_DSFinVK_Historie_FilialenXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei location.csv
                    Case Key_DSFinVK_Stamm_KassenXXX
                        strDateiName = "cashregister.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR;KASSE_BRAND;KASSE_MODELL;KASSE_SERIENNR;KASSE_SW_BRAND;KASSE_SW_VERSION;KASSE_BASISWAEH_CODE" _
                            & ";" & "KEINE_UST_ZUORDNUNG"
                    Case Key_DSFinVK_Historie_KassenXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei cashregister.csv
                    Case Key_DSFinVK_Stamm_TerminalsXXX
                        strDateiName = "slaves.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR;TERMINAL_ID;TERMINAL_BRAND;TERMINAL_MODELL;TERMINAL_SERIENNR;TERMINAL_SW_BRAND;TERMINAL_SW_VERSION"
                    Case Key_DSFinVK_Stamm_AgenturenXXX
                        strDateiName = "pa.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR;AGENTUR_ID;AGENTUR_NAME;AGENTUR_STRASSE;AGENTUR_PLZ;AGENTUR_ORT;AGENTUR_LAND;AGENTUR_STNR;AGENTUR_USTID"
                    Case Key_DSFinVK_Stamm_UmsatzsteuerXXX
                        strDateiName = "vat.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR;UST_SCHLUESSEL;UST_SATZ;UST_BESCHR"
                    Case Key_DSFinVK_Historie_UmsatzsteuerXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei vat.csv
                    Case Key_DSFinVK_Stamm_TSEXXX
                        strDateiName = "tse.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "TSE_ID" _
                            & ";" & "TSE_SERIAL" _
                            & ";" & "TSE_SIG_ALGO" _
                            & ";" & "TSE_ZEITFORMAT" _
                            & ";" & "TSE_PD_ENCODING" _
                            & ";" & "TSE_PUBLIC_KEY" _
                            & ";" & "TSE_ZERTIFIKAT_I" _
                            & ";" & "TSE_ZERTIFIKAT_II"
                    Case Key_DSFinVK_Historie_TSEXXX
                        strDateiName = ""
                        strColumns = ""

                    Case Key_DSFinVK_Abschluss_GVTypen_UmsatzsteuerXXX
                        strDateiName = "businesscases.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "GV_TYP" _
                            & ";" & "GV_NAME" _
                            & ";" & "AGENTUR_ID" _
                            & ";" & "UST_SCHLUESSEL" _
                            & ";" & "Z_UMS_BRUTTO" _
                            & ";" & "Z_UMS_NETTO" _
                            & ";" & "Z_UST"
                    Case Key_DSFinVK_Abschluss_ZahlartenXXX
                        strDateiName = "payment.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "ZAHLART_TYP" _
                            & ";" & "ZAHLART_NAME" _
                            & ";" & "Z_ZAHLART_BETRAG"
                    Case Key_DSFinVK_Abschluss_WaehrungenXXX
                        strDateiName = "cash_per_currency.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "ZAHLART_WAEH" _
                            & ";" & "ZAHLART_BETRAG_WAEH"

                    Case Key_DSFinVK_BonkopfXXX
                        strDateiName = "transactions.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "BON_NR" _
                            & ";" & "BON_TYP" _
                            & ";" & "BON_NAME" _
                            & ";" & "TERMINAL_ID" _
                            & ";" & "BON_STORNO" _
                            & ";" & "BON_START" _
                            & ";" & "BON_ENDE" _
                            & ";" & "BEDIENER_ID" _
                            & ";" & "BEDIENER_NAME" _
                            & ";" & "UMS_BRUTTO" _
                            & ";" & "KUNDE_NAME" _
                            & ";" & "KUNDE_ID" _
                            & ";" & "KUNDE_TYP" _
                            & ";" & "KUNDE_STRASSE" _
                            & ";" & "KUNDE_PLZ" _
                            & ";" & "KUNDE_ORT" _
                            & ";" & "KUNDE_LAND" _
                            & ";" & "KUNDE_USTID" _
                            & ";" & "BON_NOTIZ"
                    Case Key_DSFinVK_Historie_PersonalXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei transactions.csv
                    Case Key_DSFinVK_Historie_KundenXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei transactions.csv
                    Case Key_DSFinVK_Bonkopf_BonNotizXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei transactions.csv
                    Case Key_DSFinVK_Bonkopf_AbrechnungskreisXXX
                        strDateiName = "allocation_groups.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "ABRECHNUNGSKREIS"
                    Case Key_DSFinVK_Bonkopf_UmsatzsteuerXXX
                        strDateiName = "transactions_vat.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "UST_SCHLUESSEL" _
                            & ";" & "BON_BRUTTO" _
                            & ";" & "BON_NETTO" _
                            & ";" & "BON_UST"
                    Case Key_DSFinVK_Bonkopf_ZahlartenXXX
                        strDateiName = "datapayment.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "ZAHLART_TYP" _
                            & ";" & "ZAHLART_NAME" _
                            & ";" & "ZAHLWAEH_CODE" _
                            & ";" & "ZAHLWAEH_BETRAG" _
                            & ";" & "BASISWAEH_BETRAG"

                    Case Key_DSFinVK_BonposXXX
                        strDateiName = "lines.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "POS_ZEILE" _
                            & ";" & "GUTSCHEIN_NR" _
                            & ";" & "ARTIKELTEXT" _
                            & ";" & "POS_TERMINAL_ID" _
                            & ";" & "GV_TYP" _
                            & ";" & "GV_NAME" _
                            & ";" & "INHAUS" _
                            & ";" & "P_STORNO" _
                            & ";" & "AGENTUR_ID" _
                            & ";" & "ART_NR" _
                            & ";" & "GTIN" _
                            & ";" & "WARENGR_ID" _
                            & ";" & "WARENGR" _
                            & ";" & "MENGE" _
                            & ";" & "FAKTOR" _
                            & ";" & "EINHEIT" _
                            & ";" & "STK_BR"
                    Case Key_DSFinVK_Historie_ArtikelXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei lines.csv
                    Case Key_DSFinVK_Bonpos_UmsatzsteuerXXX
                        strDateiName = "lines_vat.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "POS_ZEILE" _
                            & ";" & "UST_SCHLUESSEL" _
                            & ";" & "POS_BRUTTO" _
                            & ";" & "POS_NETTO" _
                            & ";" & "POS_UST"
                    Case Key_DSFinVK_Bonpos_PreisfindungXXX
                        strDateiName = "itemamounts.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "POS_ZEILE" _
                            & ";" & "TYP" _
                            & ";" & "UST_SCHLUESSEL" _
                            & ";" & "PF_BRUTTO" _
                            & ";" & "PF_NETTO" _
                            & ";" & "PF_UST"
                    Case Key_DSFinVK_Bonpos_ZusatzinfoXXX
                        strDateiName = "subitems.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "POS_ZEILE" _
                            & ";" & "ZI_ART_NR" _
                            & ";" & "ZI_GTIN" _
                            & ";" & "ZI_NAME" _
                            & ";" & "ZI_WARENGR_ID" _
                            & ";" & "ZI_WARENGR" _
                            & ";" & "ZI_MENGE" _
                            & ";" & "ZI_FAKTOR" _
                            & ";" & "ZI_EINHEIT" _
                            & ";" & "ZI_UST_SCHLUESSEL" _
                            & ";" & "ZI_BASISPREIS_BRUTTO" _
                            & ";" & "ZI_BASISPREIS_NETTO" _
                            & ";" & "ZI_BASISPREIS_UST"
                    Case Key_DSFinVK_Bon_ReferenzenXXX
                        strDateiName = "references.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" _
                            & ";" & "BON_ID" _
                            & ";" & "POS_ZEILE" _
                            & ";" & "REF_TYP" _
                            & ";" & "REF_NAME" _
                            & ";" & "REF_DATUM" _
                            & ";" & "REF_Z_KASSE_ID" _
                            & ";" & "REF_Z_NR" _
                            & ";" & "REF_BON_ID"
                    Case Key_DSFinVK_Bonkopf_TransaktionXXX
                        strDateiName = "transactions_tse.csv"
                        strColumns = "Z_KASSE_ID;Z_ERSTELLUNG;Z_NR" & ";" _
                            & "BON_ID" _
                            & ";" & "TSE_ID" _
                            & ";" & "TSE_TANR" _
                            & ";" & "TSE_TA_START" _
                            & ";" & "TSE_TA_ENDE" _
                            & ";" & "TSE_TA_VORGANGSART" _
                            & ";" & "TSE_TA_SIGZ" _
                            & ";" & "TSE_TA_SIG" _
                            & ";" & "TSE_TA_FEHLER" _
                            & ";" & "TSE_VORGANGSDATEN"
                    Case Key_DSFinVK_Bonkopf_Transaktion_SignaturZusatzXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei transactions_tse.csv
                    Case Key_DSFinVK_Bonkopf_Transaktion_ProcessDataZusatzXXX
                        strDateiName = ""
                        strColumns = ""
                    ' Daten in Datei transactions_tse.csv
#End Region

                    Case Else
                        strDateiName = ""
                        strColumns = ""
                End Select

                If strDateiName <> String.Empty Then
                    ' An existing file is appended to without a second header; the header line is
                    ' written only when the file is created.
                    If IO.File.Exists(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, strDateiName)) Then
                        m_slistStreamWriter(strKey) = New IO.StreamWriter(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, strDateiName), True)
                    Else
                        m_slistStreamWriter(strKey) = New IO.StreamWriter(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, strDateiName), False)
                        m_slistStreamWriter(strKey).WriteLine(strColumns)
                    End If
                    ' Each path is registered once, for zipping and for deletion in zip mode 2.
                    If Not m_listStreamWriterDateinamen.Contains(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, strDateiName)) Then m_listStreamWriterDateinamen.Add(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, strDateiName))
                End If
            End If

            Return m_slistStreamWriter(strKey)
        End Function

        ''' <summary>
        ''' Closes every cached table and empties the cache, so a later getDatenbank call opens its
        ''' table anew.
        ''' </summary>
        Private Sub closeDatenbanken()
            For Each kv As KeyValuePair(Of String, CHISDatenbank) In m_slistDatenbanken
                kv.Value.SchliesseDatei(True)
            Next
            m_slistDatenbanken.Clear()
        End Sub

        ''' <summary>
        ''' Flushes every open writer; export calls it before closeStreamWriter so all rows reach
        ''' the disk before packing.
        ''' </summary>
        Private Sub flushStreamWriter()
            For Each kv As KeyValuePair(Of String, IO.StreamWriter) In m_slistStreamWriter
                kv.Value.Flush()
            Next
        End Sub

        ''' <summary>
        ''' Closes every writer and, when bDispose is True, disposes it too. The caller must then
        ''' clear m_slistStreamWriter, or getStreamWriter would hand out closed writers.
        ''' </summary>
        Private Sub closeStreamWriter(ByVal bDispose As Boolean)
            For Each kv As KeyValuePair(Of String, IO.StreamWriter) In m_slistStreamWriter
                kv.Value.Close()
                If bDispose Then kv.Value.Dispose()
            Next
        End Sub

        ''' <summary>
        ''' Deletes every registered file, then the per-closing subfolder; Directory.Delete without
        ''' recursion succeeds only if the folder is empty by then. Finally empties the path list.
        ''' </summary>
        Private Sub deleteStreamWriterDateien()
            For Each strDateiName As String In m_listStreamWriterDateinamen
                globale_Funktionen.LoescheDatei(strDateiName, Nothing)
            Next
            If m_strExport_Unterverzeichnis <> String.Empty Then
                IO.Directory.Delete(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis))
            End If
            m_listStreamWriterDateinamen.Clear()
        End Sub

        ''' <summary>
        ''' Copies the index file next to the CSV files as index.xml, preferring
        ''' DSFinV-K_index_{version}.xml and falling back to DSFinV-K_index.xml. It returns False
        ''' and copies nothing when neither exists; export does not read the result.
        ''' </summary>
        Private Function copyIndexXML(ByVal strVersion As String) As Boolean
            copyIndexXML = False

            Dim strQuellDateiName As String
            If strVersion <> String.Empty AndAlso globale_Funktionen.GibtEsDatei($"DSFinV-K_index_{strVersion}.xml") Then
                strQuellDateiName = $"DSFinV-K_index_{strVersion}.xml"
            Else
                strQuellDateiName = "DSFinV-K_index.xml"
            End If
            If globale_Funktionen.GibtEsDatei(strQuellDateiName) Then
                globale_Funktionen.DateiKopieren(strQuellDateiName, IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, "index.xml"), Nothing)
                ' Registering index.xml puts it into the zip and onto the delete list.
                m_listStreamWriterDateinamen.Add(IO.Path.Combine(m_strZielVerzeichnis, m_strExport_Unterverzeichnis, "index.xml"))
                copyIndexXML = True
            End If
        End Function

        ''' <summary>
        ''' Zips every registered file into the run folder and returns the zip path, or an empty
        ''' string when createZip throws; callers keep the loose files when they get the empty
        ''' string.
        ''' </summary>
        Private Function ExportPacken() As String
            ExportPacken = ""

            Dim strZipDateiName As String
            ' One number when first and last agree, else a range: first 000041 and last 000043 for
            ' register K1 give DSFinVKExport_K1_ZNr_000041-000043.zip.
            If m_strExport_ErstZNr = m_strExport_LetztZNr Then
                strZipDateiName = IO.Path.Combine(m_strZielVerzeichnis, $"DSFinVKExport_{m_strZKasseID}_ZNr_{m_strExport_ErstZNr}.zip")
            Else
                strZipDateiName = IO.Path.Combine(m_strZielVerzeichnis, $"DSFinVKExport_{m_strZKasseID}_ZNr_{m_strExport_ErstZNr}-{m_strExport_LetztZNr}.zip")
            End If

            Try
                MidaVik.MidaVik.createZip(strZipDateiName, m_listStreamWriterDateinamen.ToArray, True, False)

                Return strZipDateiName
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Finds the register's backup archives for each day in the range, unpacks or copies them
        ''' into strZielVerzeichnis and returns the resulting files keyed by day as yyyyMMdd text.
        ''' The file extension searched depends on m_bAufrufAusKasse. If no archive matches any day,
        ''' the first archive of the register in sort order is handed over instead.
        ''' </summary>
        Private Function kopiereTARExporte(ByVal strZKasseID As String, ByVal dtDatumVon As DateTime, ByVal dtDatumBis As DateTime, ByVal strZielVerzeichnis As String) As SortedList(Of String, List(Of String))
            'Rückgabe: Datum, Liste der TAR-Exporte an dem betr. Datum

            kopiereTARExporte = New SortedList(Of String, List(Of String))

            Dim listTAR_Export As New List(Of String)

            ' Every day from dtDatumVon to dtDatumBis, both included, plus the distinct years, so
            ' the recursive folder search runs once per year rather than once per day.
            Dim listDaten As New List(Of String)
            Dim listJahre As New List(Of String)
            Dim dt As DateTime = dtDatumVon
            Dim strDatum As String
            Do While dt.Date <= dtDatumBis.Date
                strDatum = dt.ToString("yyyyMMdd")
                listDaten.Add(strDatum)
                If Not listJahre.Contains(strDatum.Substring(0, 4)) Then listJahre.Add(strDatum.Substring(0, 4))
                dt = dt.AddDays(1)
            Loop

            For Each strJahr As String In listJahre
                ' A pattern such as K1_yyyy*.zip limits the search to that year's archives; the
                ' exact day is then checked through getDatumTARExport.
                Dim strSearch_TAR_Export As String = $"{strZKasseID}_{strJahr}*{If(m_bAufrufAusKasse, ".tar", ".zip")}"
                For Each strTAR_Export As String In New List(Of String)(IO.Directory.GetFiles(m_strBackupTARPfad, strSearch_TAR_Export, IO.SearchOption.AllDirectories))
                    strDatum = ""
                    If getDatumTARExport(strTAR_Export, strDatum) Then
                        If listDaten.Contains(strDatum) Then
                            listTAR_Export.Add(strTAR_Export)
                            kopiereTARExporte_extractZip(strDatum, strTAR_Export, strZielVerzeichnis, kopiereTARExporte)
                        End If
                    End If
                Next
            Next

            ' Fallback when no archive matched a day: all archives of the register are sorted and
            ' the first is taken. Its day comes from getDatumTARExport and may be empty, in which
            ' case the file is still unpacked or copied but not returned.
            If listTAR_Export.Count = 0 Then
                Dim strSearch_TAR_Export As String = $"{strZKasseID}_*{If(m_bAufrufAusKasse, ".tar", ".zip")}"
                Dim listTAR_Export_Last As List(Of String) = New List(Of String)(IO.Directory.GetFiles(m_strBackupTARPfad, strSearch_TAR_Export, IO.SearchOption.AllDirectories))
                If listTAR_Export_Last.Count > 0 Then
                    listTAR_Export_Last.Sort()
                    strDatum = ""
                    getDatumTARExport(listTAR_Export_Last(0), strDatum)
                    kopiereTARExporte_extractZip(strDatum, listTAR_Export_Last(0), strZielVerzeichnis, kopiereTARExporte)
                End If
            End If

        End Function

        ''' <summary>
        ''' A .zip is extracted into strZielVerzeichnis and counts as unpacked only if a file named
        ''' like the zip without its last extension then exists there: K1_x.tar.zip must yield
        ''' K1_x.tar. Otherwise, and after any exception, the archive is copied as it is,
        ''' overwriting a file of the same name. A file is recorded only under a non-empty strDatum.
        ''' </summary>
        Private Sub kopiereTARExporte_extractZip(ByVal strDatum As String, ByVal strTARExport As String, ByVal strZielVerzeichnis As String, ByRef slistDatumTARExporte As SortedList(Of String, List(Of String)))
            Dim bEntpackt As Boolean = False
            Try
                'Versuch, die TAR-Export-Datei zu extrahieren:
                If IO.Path.GetExtension(strTARExport).ToLower = ".zip" AndAlso MidaVik.MidaVik.extractZip(strTARExport, strZielVerzeichnis) Then
                    'tar-Datei aus der TAR-Export-Zip-Datei holen
                    Dim strTAR_Datei As String = IO.Path.Combine(strZielVerzeichnis, IO.Path.GetFileName(strTARExport.Substring(0, strTARExport.LastIndexOf("."))))
                    If IO.File.Exists(strTAR_Datei) Then
                        bEntpackt = True
                        If strDatum <> String.Empty Then
                            If Not slistDatumTARExporte.ContainsKey(strDatum) Then slistDatumTARExporte.Add(strDatum, New List(Of String))
                            slistDatumTARExporte(strDatum).Add(strTAR_Datei)
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try

            If Not bEntpackt Then
                'Versuch, die TAR-Export-Datei direkt zu kopieren:
                Try
                    Dim strDateiName As String = IO.Path.Combine(strZielVerzeichnis, IO.Path.GetFileName(strTARExport))
                    IO.File.Copy(strTARExport, strDateiName, True)
                    If IO.File.Exists(strDateiName) AndAlso strDatum <> String.Empty Then
                        If Not slistDatumTARExporte.ContainsKey(strDatum) Then slistDatumTARExporte.Add(strDatum, New List(Of String))
                        slistDatumTARExporte(strDatum).Add(strDateiName)
                    End If
                Catch ex As Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Reads the day from a file name of the form ID_yyyyMMdd_rest: the text after the first
        ''' underscore must have an underscore at index 8, and its first eight characters become
        ''' strDatum. K1_yyyyMMdd_1.zip gives yyyyMMdd; a name without that shape returns False with
        ''' strDatum empty.
        ''' </summary>
        Private Function getDatumTARExport(ByVal strTARExport As String, ByRef strDatum As String) As Boolean
            strDatum = ""
            Dim strDateiName As String = IO.Path.GetFileName(strTARExport).Substring(IO.Path.GetFileName(strTARExport).IndexOf("_") + 1)
            If strDateiName.Length > 8 AndAlso strDateiName.Substring(8, 1) = "_" Then
                strDatum = strDateiName.Substring(0, 8)
                Return True
            Else
                Return strDatum <> String.Empty
            End If
        End Function

        ''' <summary>
        ''' Prepares a text value for one CSV column: trailing blanks are dropped, semicolons become
        ''' commas, and double quotes, CR and LF are removed. A;B "x" followed by spaces becomes A,B
        ''' x.
        ''' </summary>
        Private Function getText4Export(ByVal strText As String) As String
            Return strText.TrimEnd.Replace(m_strSpaltentrenner, m_strSpaltentrenner_Ersatz).Replace(m_strTextbegrenzer, m_strTextbegrenzer_Ersatz).Replace(ControlChars.Cr, "").Replace(ControlChars.Lf, "")
        End Function

        ''' <summary>
        ''' Formats with a fixed number of decimals, no digit grouping and a decimal comma: 2.5 with
        ''' 3 decimals gives 2,500, 1234.5 with 2 gives 1234,50, and 0 decimals uses the plain
        ''' pattern 0.
        ''' </summary>
        Private Function formatNumber4Export(ByVal dWert As Double, ByVal iAnzDezimalstellen As Integer) As String
            Dim strNumberFormat As String = "0"
            If iAnzDezimalstellen > 0 Then strNumberFormat &= "." & New String("0"c, iAnzDezimalstellen)
            Return dWert.ToString(strNumberFormat, m_oCultureInfoDE)
        End Function


        ''' <summary>
        ''' Clears the state of one closing before the next: Z number, stamps, collected VAT keys
        ''' and TSE IDs, and the subfolder name. First and last Z number are cleared only in
        ''' per-closing mode.
        ''' </summary>
        Private Sub resetExportMember(ByVal bExportProAbschluss As Boolean)
            m_iSuche_ZNr = 0
            m_strExport_ZNr = ""
            m_strExport_ZErstellung = ""
            m_listExport_UStSchluessel.Clear()
            m_listExport_TSEID.Clear()
            m_strExport_Unterverzeichnis = ""
            If bExportProAbschluss Then
                m_strExport_ErstZNr = ""
                m_strExport_LetztZNr = ""
            End If
            resetExportMember_Bopkopf()
        End Sub

        Private Sub resetExportMember_Bopkopf()
            resetExportMember_Boppos()
        End Sub

        Private Sub resetExportMember_Boppos()
        End Sub


        ''' <summary>
        ''' Result of one export: an error text, or per-day counts of closings, receipts and TAR
        ''' exports, plus a total kept under the empty key.
        ''' </summary>
        Public Class CDSFinVK_Export_Ergebnis
            Private m_strFehlerText As String = ""

            Private m_slistDatum_Export_Ergebnis_Detail As New SortedList(Of String, CDSFinVK_Export_Ergebnis_Detail)

            Public Property FehlerText As String
                Get
                    Return m_strFehlerText
                End Get
                Set(ByVal value As String)
                    m_strFehlerText = value
                End Set
            End Property

            Public ReadOnly Property ListeDatum_Export_Ergebnis_Detail As SortedList(Of String, CDSFinVK_Export_Ergebnis_Detail)
                Get
                    Return m_slistDatum_Export_Ergebnis_Detail
                End Get
            End Property

            ''' <summary>
            ''' Normalises the day key in place, since it is ByRef and the caller reuses it as the
            ''' key. Text longer than 10 characters keeps its first 10, exactly 8 characters
            ''' yyyyMMdd become yyyy-MM-dd, and other lengths stay as they are. It also makes sure
            ''' both the day entry and the total entry exist.
            ''' </summary>
            Private Sub ListeneintragDatumUndSumme(ByRef strDatum As String)
                If strDatum.Length > 10 Then
                    strDatum = strDatum.Substring(0, 10)
                ElseIf strDatum.Length = 8 Then
                    strDatum = $"{strDatum.Substring(0, 4)}-{strDatum.Substring(4, 2)}-{strDatum.Substring(6, 2)}"
                End If

                If Not m_slistDatum_Export_Ergebnis_Detail.ContainsKey(strDatum) Then m_slistDatum_Export_Ergebnis_Detail.Add(strDatum, New CDSFinVK_Export_Ergebnis_Detail)
                If Not m_slistDatum_Export_Ergebnis_Detail.ContainsKey("") Then m_slistDatum_Export_Ergebnis_Detail.Add("", New CDSFinVK_Export_Ergebnis_Detail)
            End Sub

            ''' <summary>
            ''' Counts the closing under its day and again under the total; strDatum is set to the
            ''' empty key for the second call.
            ''' </summary>
            Public Sub addiereAbschluss(ByVal strDatum As String, ByVal iZNr As Integer)
                ListeneintragDatumUndSumme(strDatum)
                m_slistDatum_Export_Ergebnis_Detail(strDatum).addiereAbschluss(iZNr)
                strDatum = ""
                m_slistDatum_Export_Ergebnis_Detail(strDatum).addiereAbschluss(iZNr)
            End Sub

            Public Sub addiereBeleg(ByVal strDatum As String, ByVal strBelegNr As String)
                ListeneintragDatumUndSumme(strDatum)
                m_slistDatum_Export_Ergebnis_Detail(strDatum).addiereBeleg(strBelegNr)
                strDatum = ""
                m_slistDatum_Export_Ergebnis_Detail(strDatum).addiereBeleg(strBelegNr)
            End Sub

            ''' <summary>
            ''' An empty day from a backup file is counted only in the total, because
            ''' ListeneintragDatumUndSumme then creates just the empty entry, which is the total
            ''' itself.
            ''' </summary>
            Public Sub addiereTARExport(ByVal strDatum As String)
                ListeneintragDatumUndSumme(strDatum)
                If strDatum <> String.Empty Then m_slistDatum_Export_Ergebnis_Detail(strDatum).addiereTARExport()
                strDatum = ""
                m_slistDatum_Export_Ergebnis_Detail(strDatum).addiereTARExport()
            End Sub

            ''' <summary>
            ''' Counters for one day or for the total; minimum and maximum start as 0 or empty and
            ''' take the first value added.
            ''' </summary>
            Public Class CDSFinVK_Export_Ergebnis_Detail
                Private m_iAnzahlAbschluesse As Integer = 0
                Private m_iZNrMin As Integer = 0
                Private m_iZNrMax As Integer = 0
                Private m_iAnzahlBelege As Integer = 0
                Private m_strBelegNrMin As String = ""
                Private m_strBelegNrMax As String = ""
                Private m_iAnzahlTARExporte As Integer = 0

                Public ReadOnly Property AnzahlAbschluesse As Integer
                    Get
                        Return m_iAnzahlAbschluesse
                    End Get
                End Property

                Public ReadOnly Property ZNrMin As Integer
                    Get
                        Return m_iZNrMin
                    End Get
                End Property

                Public ReadOnly Property ZNrMax As Integer
                    Get
                        Return m_iZNrMax
                    End Get
                End Property

                Public ReadOnly Property AnzahlBelege As Integer
                    Get
                        Return m_iAnzahlBelege
                    End Get
                End Property

                Public ReadOnly Property BelegNrMin As String
                    Get
                        Return m_strBelegNrMin
                    End Get
                End Property

                Public ReadOnly Property BelegNrMax As String
                    Get
                        Return m_strBelegNrMax
                    End Get
                End Property

                Public ReadOnly Property AnzahlTARExporte As Integer
                    Get
                        Return m_iAnzahlTARExporte
                    End Get
                End Property

                Public Sub addiereAbschluss(ByVal iZNr As Integer)
                    m_iAnzahlAbschluesse += 1
                    ' 0 marks an unset minimum or maximum, so the first Z number added sets both.
                    If m_iZNrMin = 0 OrElse iZNr < m_iZNrMin Then m_iZNrMin = iZNr
                    If m_iZNrMax = 0 OrElse iZNr > m_iZNrMax Then m_iZNrMax = iZNr
                End Sub

                Public Sub addiereBeleg(ByVal strBelegNr As String)
                    m_iAnzahlBelege += 1
                    ' Receipt IDs are compared as text, so 99 sorts after 100 and the minimum and
                    ' maximum follow text order, not numeric order.
                    If m_strBelegNrMin = String.Empty OrElse strBelegNr < m_strBelegNrMin Then m_strBelegNrMin = strBelegNr
                    If m_strBelegNrMax = String.Empty OrElse strBelegNr > m_strBelegNrMax Then m_strBelegNrMax = strBelegNr
                End Sub

                Public Sub addiereTARExport()
                    m_iAnzahlTARExporte += 1
                End Sub
            End Class
        End Class

    End Class
End Namespace
