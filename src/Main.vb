Imports System.IO
Imports System.Management
Imports System.Net.Http
Imports Microsoft.VisualBasic.FileIO
Imports System.Text.RegularExpressions
Imports System.Text

Public Class Main
    ''' <summary>
    ''' Version string of the accepted local info file. It is compared with Remote_Version as plain
    ''' text, character by character, not as numbers.
    ''' </summary>
    Private Local_Version As String
    Private Remote_Version As String

    ''' <summary>
    ''' VERSION, VALID_FROM, VALID_TILL, DESCRIPTION and the two file lists are shared state that
    ''' parseInfoFile overwrites on every call. After checkForRemoteUpdate they describe the remote
    ''' release, and after checkForLocalUpdate they describe the stored one, so the order of those
    ''' calls decides what the rest of the form sees.
    ''' </summary>
    Private VERSION As String
    Private VALID_FROM As String
    Private VALID_TILL As String
    Private DESCRIPTION As String
    ''' <summary>
    ''' VB Collections are 1-based, which is why countDownloadFiles loops from 1 to Count. Each
    ''' entry is a relative path that is used under LocalDir and under the card root.
    ''' </summary>
    Private FILELIST_POINT As New Collection
    Private FILELIST_MEDIA As New Collection
    Friend TempDir As String = My.Computer.FileSystem.SpecialDirectories.Temp
    ''' <summary>
    ''' Download folder under the user's Temp directory. It holds the info files, the
    ''' pending-download marker and every downloaded file in the relative layout of the lists.
    ''' </summary>
    Friend LocalDir As String = TempDir & "\Valbetia_Update"
    ''' <summary>
    ''' Base URL for every download. Relative file names are appended after a "/".
    ''' </summary>
    Friend Const RemoteDir = "http://www.update-server.example/update"
    ''' <summary>
    ''' Name of the info file on the server and of the accepted local copy.
    ''' </summary>
    Private Const InfoFile As String = "update.txt"
    ''' <summary>
    ''' A freshly downloaded info file is stored under this name until Check_Click either promotes
    ''' it to InfoFile or deletes it.
    ''' </summary>
    Private Const InfoFileRemote As String = "remote_update.txt"

    ''' <summary>
    ''' Holds the full local path of the download in progress. If the program stops mid-download,
    ''' cleanupDownloads finds this marker and deletes the partial file.
    ''' </summary>
    Private f_pending_DL As String = LocalDir & "\_pending_download_.txt"   'File in dem die neu begonnene Download-Datei beschrieben wird, für Cleanup-routine

    ''' <summary>
    ''' Nothing for a DateTime is DateTime.MinValue, so the first IsINConnected call always pings.
    ''' </summary>
    Public IsINConnected_Last_OK As DateTime = Nothing

    ' If the app is copied to the desktop, it needs to be relocated to the Temp folder
    ' otherwise it won't be able to replace itself with the updated version.
    ' While it's copied over, we also check if a newer version of the app itself is available
    Private Sub relocateAndRelaunch()

        ' A copy already running from Temp does not relocate again. This also stops the relaunched
        ' copy from looping.
        If Application.StartupPath = My.Computer.FileSystem.SpecialDirectories.Temp Then Exit Sub

        ' Replace is case-sensitive here, so only an upper-case ".EXE" extension is lowered. The
        ' Temp copy keeps the same file name otherwise.
        Dim app_temp_file As String = Replace(Path.GetFileName(Application.ExecutablePath), ".EXE", ".exe")
        Dim app_temp_file_path As String = Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, app_temp_file)

        ' If a temporary file exists delete it
        Try
            ' File.Delete does nothing for a missing file. It throws when the file is locked, for
            ' example by a running Temp copy, and in that case the program keeps running from
            ' where it started.
            File.Delete(app_temp_file_path)
        Catch
            Exit Sub
        End Try


        ' Download temporary file
        If IsINConnected(False) Then
            Dim app_remote As String = RemoteDir & "/" & app_temp_file

            Dim try_redirect As Boolean = False

' Jump target for a single retry after a 301 redirect page.
Download_Retry:

            Try
                ' No credentials, no progress dialog, a 5000 ms timeout, and overwrite enabled.
                ' Any failure deletes whatever partial file was left.
                My.Computer.Network.DownloadFile(app_remote, app_temp_file_path, Nothing, Nothing, False, 5000, True)
            Catch
                File.Delete(app_temp_file_path)
            End Try

            ' A file under 2 KB that contains a 302 title is an HTML redirect page, not the
            ' program, so it is discarded.
            If File.Exists(app_temp_file_path) AndAlso New FileInfo(app_temp_file_path).Length < 2048 AndAlso InStr(File.ReadAllText(app_temp_file_path), "<title>302") > 0 Then
                File.Delete(app_temp_file_path)
            End If

            If File.Exists(app_temp_file_path) AndAlso New FileInfo(app_temp_file_path).Length < 2048 AndAlso InStr(File.ReadAllText(app_temp_file_path), "<title>301") > 0 And (try_redirect = False) Then
                Dim www_page As String = File.ReadAllText(app_temp_file_path)
                Try
                    app_remote = Regex.Match(www_page, "http://[^""]*").ToString
                    try_redirect = True
                    GoTo Download_Retry
                Catch
                End Try
            End If

        End If

        ' if the new file does not exist, is corrupt, of 0 bytes, or not nearly as long as the current file, remove it
        If File.Exists(app_temp_file_path) AndAlso New FileInfo(app_temp_file_path).Length < 102400 Then
            File.Delete(app_temp_file_path)
        End If

        ' When no newer program could be fetched, the running executable itself is copied to Temp,
        ' so the relocation still happens.
        If Not File.Exists(app_temp_file_path) Then
            ' Copy temp file
            Try
                My.Computer.FileSystem.CopyFile(Application.ExecutablePath, app_temp_file_path)
            Catch
                File.Delete(app_temp_file_path)
            End Try
        End If

        ' See if the temporary file exists, launch that copy & then quit.
        If File.Exists(app_temp_file_path) Then
            Try
                ' The Temp copy is started and this instance closes. If the start fails, this
                ' instance simply keeps running.
                Process.Start(app_temp_file_path)
                Me.Close()
                Application.Exit()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends to the log box and scrolls to its end. Callers add their own vbCrLf line breaks.
    ''' </summary>
    Private Sub addMsg(txt As String)
        Msg.AppendText(txt)
        Msg.ScrollToCaret()
    End Sub

    'Returns a string with the latest version on the hard disk
    Private Function checkForLocalUpdate() As String
        ' If the file exists but has no VERSION, parseInfoFile deletes it and sets VERSION to
        ' Nothing. VB compares Nothing as equal to "", so callers treat both cases as no local
        ' version.
        Dim local_version As String = ""

        If File.Exists(LocalDir & "\" & InfoFile) Then
            Call parseInfoFile(LocalDir & "\" & InfoFile)
            local_version = VERSION
        End If

        Return local_version
    End Function

    ''' <summary>
    ''' Returns "" when offline or when the download fails. On success, the shared fields hold the
    ''' remote release, including its file lists. silent suppresses the error box for the background
    ''' check.
    ''' </summary>
    Private Function checkForRemoteUpdate(Optional silent As Boolean = False) As String
        Dim remote_version As String = ""

        Try
            ' MkDir throws when the folder already exists, and that error is ignored. This
            ' guarantees LocalDir exists before the download and before deleteLocalFiles.
            MkDir(LocalDir)
        Catch
        End Try

        If IsINConnected(False) Then

            Try
                ' 30000 ms timeout, no progress UI, overwrite enabled.
                My.Computer.Network.DownloadFile(RemoteDir & "/" & InfoFile, LocalDir & "\" & InfoFileRemote, Nothing, Nothing, False, 30000, True)
            Catch
                If Not silent Then MsgBox("Fehler beim Herunterladen der Update-Informationen. Bitte versuchen Sie es erneut.", MsgBoxStyle.Critical)
                Return remote_version
            End Try

            ' This parse replaces the field values left by any earlier local parse.
            parseInfoFile(LocalDir & "\" & InfoFileRemote)

            remote_version = VERSION
        End If
        Return remote_version
    End Function

    'Gibt Anzahl der geladenen Downloads zur aktuellen Version zurück
    Public Function countDownloadFiles() As Integer
        Dim cnt = 0

        For i = 1 To FILELIST_POINT.Count
            If File.Exists(LocalDir & "\" & FILELIST_POINT(i)) Then cnt += 1
        Next
        For i = 1 To FILELIST_MEDIA.Count
            If File.Exists(LocalDir & "\" & FILELIST_MEDIA(i)) Then cnt += 1
        Next

        Return cnt
    End Function

    Private Sub deleteLocalFiles()
        ' Only the top level is listed, and each subdirectory is removed with all its contents.
        Dim files = FileIO.FileSystem.GetFiles(LocalDir, FileIO.SearchOption.SearchTopLevelOnly)
        Dim dirs = FileIO.FileSystem.GetDirectories(LocalDir, FileIO.SearchOption.SearchTopLevelOnly)

        For Each fname In files
            ' The test is by name suffix, so both InfoFile and InfoFileRemote survive, because
            ' "remote_update.txt" also ends in "update.txt". Check_Click depends on this when it
            ' moves the remote file right after this call.
            If Not fname.EndsWith(InfoFile) Then
                FileIO.FileSystem.DeleteFile(fname)
            End If
        Next
        For Each fdir In dirs
            FileIO.FileSystem.DeleteDirectory(fdir, FileIO.DeleteDirectoryOption.DeleteAllContents)
        Next
    End Sub

    Public Function IsINConnected(showUI As Boolean) As Boolean

        ' A successful check, or a finished download, is reused for 5 seconds, so the per-file
        ' checks in the download loops do not ping each time.
        If (DateTime.Now - IsINConnected_Last_OK).TotalSeconds < 5 Then
            Console.WriteLine("noch frisch ...")
            Return True
        Else
            Console.WriteLine("Nicht mehr frisch, prüfe erneut!")
        End If

        Try
            ' If() returns the default host when the environment variable is not set. Exceptions
            ' such as name-resolution failures are swallowed, and the next host is tried.
            If My.Computer.Network.Ping(If(Environment.GetEnvironmentVariable("VALBETIA_PING_HOST"), "8.8.8.8"), 3000) Then
                IsINConnected_Last_OK = DateTime.Now
                Return True
            End If
        Catch
        End Try

        Try
            ' Second attempt against the update server's host, also with a 3000 ms timeout. Only
            ' when both pings fail is the connection reported missing.
            If My.Computer.Network.Ping("www.update-server.example", 3000) Then
                IsINConnected_Last_OK = DateTime.Now
                Return True
            End If
        Catch
        End Try

        ' showUI only controls the message box. The return value is False either way.
        If showUI Then
            MsgBox("Es besteht keine Internetverbindung oder der Update-Server ist nicht erreichbar. Bitte stellen Sie eine Verbindung her und versuchen Sie es erneut.", MsgBoxStyle.Critical, "Valbetia-UpdateManager: Internet-Verbindungsfehler")
        End If
        Return False
    End Function

    'gibt DriveInfo des Valbetia-Karten-Laufwerks zurück, falls vorhanden
    Public Function getValbetiaCardDrive() As DriveInfo
        Dim objDriveInfo As DriveInfo
        Dim allDrives() As DriveInfo
        Dim di As DriveInfo

        objDriveInfo = Nothing
        allDrives = System.IO.DriveInfo.GetDrives()
        For Each di In allDrives
            ' DriveInfo.ToString() gives the root with a trailing backslash, for example "E:\", so
            ' appending "PALM" gives "E:\PALM".
            If (di.IsReady And di.DriveType = DriveType.Removable) AndAlso Directory.Exists(di.ToString() & "PALM") Then
                objDriveInfo = di
            End If
        Next
        Return objDriveInfo
    End Function

    'Liest die Infos-Datei ein und füllt Version, Gültigkeit, Beschreibung und Dateilisten
    Public Sub parseInfoFile(f As String)
        Dim objReader As StringReader
        Dim strcon As String
        Dim item_temp() As String
        Dim key As String
        Dim val As String

        ' Trim acts on the whole text, removing leading and trailing whitespace of the file, not
        ' of each line.
        strcon = Trim(File.ReadAllText(f, Encoding.GetEncoding("ISO-8859-1")))    'Infos-Dateien liegen in ISO-8859-1 vor (Umlaute)
        objReader = New StringReader(strcon)

        ' Clearing first prevents values from a previously parsed file from surviving when this
        ' file omits a key.
        VERSION = Nothing
        VALID_FROM = Nothing
        VALID_TILL = Nothing
        DESCRIPTION = Nothing
        FILELIST_POINT.Clear()
        FILELIST_MEDIA.Clear()


        Do
            Dim strline As String = objReader.ReadLine()
            If strline Is Nothing Then Exit Do
            If strline = "" Then Continue Do
            If strline(0) = "#" Then Continue Do

            If strline.Contains("=") Then
                item_temp = strline.Split("=")

                ' Split never yields Nothing, but VB compares Nothing as equal to "". A line
                ' starting with "=" therefore ends parsing at that point.
                If item_temp(0) = Nothing Then Exit Do
                key = UCase(Trim(item_temp(0)))
                val = Trim(item_temp(1))
                ' Backslashes are normalized first, then any ".." path segment rejects the entry.
                ' Example: "media\..\x.jpg" splits into media, .., x.jpg and is skipped.
                ' "a..b.jpg" has no such segment and is kept.
                If key.StartsWith("FILE_") AndAlso Array.IndexOf(val.Replace("\", "/").Split("/"), "..") >= 0 Then Continue Do 'Datei läge außerhalb des Download-Ordners bzw. der Karte

                If key = "VERSION" Then
                    VERSION = val
                End If
                If key = "VALID_FROM" Then
                    VALID_FROM = val
                End If
                If key = "VALID_TILL" Then
                    VALID_TILL = val
                End If
                If key = "FILE_POINT" Then
                    FILELIST_POINT.Add(val)
                End If
                If key = "FILE_MEDIA" Then
                    FILELIST_MEDIA.Add(val)
                End If
                If key = "DESCRIPTION" Then
                    ' ReadToEnd consumes every remaining line. Its trimmed text is appended with
                    ' no separator after the value. Any keys after DESCRIPTION become description
                    ' text, and the next ReadLine returns Nothing, which ends the loop.
                    DESCRIPTION = Trim(val) & Trim(objReader.ReadToEnd())
                End If
            End If
        Loop
        ' A file without a VERSION key is deleted, so it cannot be picked up again as a valid info
        ' file.
        If VERSION Is Nothing Then
            File.Delete(f)
        End If

    End Sub

    'Löscht alle Abgebrochene Downloads (welche in _pending_download_.txt vermerkt wurden) - Aufruf am besten am start jeden downloads
    Private Sub cleanupDownloads()
        If File.Exists(f_pending_DL) Then
            ' The marker's content is the full local path of the interrupted download, as written
            ' by downloadIfMissing.
            Dim f_corrupt As String = File.ReadAllText(f_pending_DL)
            If File.Exists(f_corrupt) Then File.Delete(f_corrupt)

            File.Delete(f_pending_DL)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the file exists locally afterwards, whether it was already there or just
    ''' downloaded. f is a relative path from a file list.
    ''' </summary>
    Private Function downloadIfMissing(f As String) As Boolean
        Dim f_local As String
        Dim f_remote As String

        f_local = LocalDir & "\" & f
        ' Example: "media/1/a.jpg" becomes LocalDir\media\1\a.jpg. Any doubled separators from a
        ' leading slash are collapsed.
        f_local = f_local.Replace("/", "\")
        f_local = f_local.Replace("\\", "\")

        f_remote = RemoteDir & "/" & f
        f_remote = f_remote.Replace("\", "/")
        f_remote = f_remote.Replace("//", "/")
        f_remote = f_remote.Replace("http:/www", "http://www")

        ' Removes any earlier partial file before a new download can begin, since only one marker
        ' exists at a time.
        cleanupDownloads()

        If Not File.Exists(f_local) Then
            Try
                ' The marker is written before the transfer starts, so an abort at any point
                ' leaves a record for cleanupDownloads.
                File.WriteAllText(f_pending_DL, f_local)
                ' showUI True shows the progress dialog with cancel. A cancel or failure throws
                ' into the outer Catch, which deletes the partial file and the marker.
                My.Computer.Network.DownloadFile(f_remote, f_local, Nothing, Nothing, True, 30000, True)
                If File.Exists(f_pending_DL) Then File.Delete(f_pending_DL)
                IsINConnected_Last_OK = DateTime.Now

                ' A HEAD request copies the server's Last-Modified time onto the local file.
                ' Install_Click compares that timestamp and the length to skip unchanged media
                ' files. A missing header makes .Value throw, and the file keeps its local time.
                Try                                                             'ohne Datum vom Server bleibt der fertige Download erhalten
                    Using Client = New HttpClient()
                        Dim FileRequest = New HttpRequestMessage(HttpMethod.Head, f_remote)
                        Dim HeadResult = Client.SendAsync(FileRequest).Result
                        Dim Last_Mod As DateTimeOffset = HeadResult.Content.Headers.LastModified.Value

                        File.SetLastWriteTimeUtc(f_local, Last_Mod.DateTime)
                    End Using
                Catch
                End Try

            Catch
                If File.Exists(f_local) Then File.Delete(f_local)
                If File.Exists(f_pending_DL) Then File.Delete(f_pending_DL) 'löscht auch kaputten download aus mem zeiger
            End Try
        End If

        ' Same guard as in relocateAndRelaunch: a small 302 page saved in place of the real file
        ' is removed, so the call reports failure.
        If File.Exists(f_local) AndAlso New FileInfo(f_local).Length < 2048 AndAlso InStr(File.ReadAllText(f_local), "<title>302 Found</title>") > 0 Then
            File.Delete(f_local)
        End If

        Return File.Exists(f_local)
    End Function

    Private Sub Check_Click(sender As Object, e As EventArgs) Handles Check.Click
        Dim ready As Boolean = False
        Dim update As Boolean = False

        If Not IsINConnected(True) Then
            Exit Sub
        End If

        Remote_Version = checkForRemoteUpdate()
        ' The fields now hold the remote lists, so this checks whether the remote release is
        ' already fully downloaded. Only then is Install enabled right away.
        ready = ((Remote_Version = Local_Version) And (countDownloadFiles() = (FILELIST_POINT.Count + FILELIST_MEDIA.Count)))
        Install.Enabled = ready

        ' An empty Remote_Version means offline or a failed download. In that case no dialog is
        ' shown, and the summary at Fertig runs with update False.
        If Remote_Version > "" Then
            UpdateInfo.Version.Text = Remote_Version
            UpdateInfo.Valid.Text = VALID_FROM & " - " & VALID_TILL
            UpdateInfo.Info.Text = DESCRIPTION
            ' When everything is present, the dialog shows a label instead of the download button.
            UpdateInfo.DL_Button.Enabled = Not ready
            UpdateInfo.DL_Button.Visible = Not ready
            UpdateInfo.DL_Label.Enabled = ready
            UpdateInfo.DL_Label.Visible = ready
            UpdateInfo.SetDesktopLocation(Location.X + 150, Location.Y + 250)

            update = (UpdateInfo.ShowDialog() = DialogResult.OK)
            ' Declining skips the downloads. update stays False, so the download loop does not
            ' run.
            If Not update Then GoTo Fertig

            addMsg("Aktuelle Download-Version ist v" & Remote_Version & ", gültig für Theorie-Prüfungen vom " & vbCrLf & VALID_FROM & " bis " & VALID_TILL & "." & vbCrLf & vbCrLf)
        Else
            addMsg("Es steht momentan kein neues Update zum Download zur Verfügung" & vbCrLf & vbCrLf)
            GoTo Fertig
        End If

        ' A different version makes all old downloads obsolete. The remote info file becomes the
        ' local one, so later runs read the new release as local.
        If Remote_Version <> Local_Version Then
            Call deleteLocalFiles() ' delete local files since they are obsolete
            If File.Exists(LocalDir & "\" & InfoFile) Then File.Delete(LocalDir & "\" & InfoFile)
            If File.Exists(LocalDir & "\" & InfoFileRemote) Then File.Move(LocalDir & "\" & InfoFileRemote, LocalDir & "\" & InfoFile)
            Local_Version = Remote_Version
        End If
        ' When the versions are equal, the remote copy is redundant and removed.
        If File.Exists(LocalDir & "\" & InfoFileRemote) Then File.Delete(LocalDir & "\" & InfoFileRemote)

        'eigentliche Downloads
        Dim anz_geprueft As Integer = 0
        Dim anz_soll As Integer = FILELIST_POINT.Count + FILELIST_MEDIA.Count
        Dim anz_erfolgreich_DL As Integer = 0

        ' At most 3 passes, each retrying only the missing files. Example: 10 files, pass 1 gets
        ' 8, pass 2 gets the other 2. At the top of the next pass, ready is True and the loop
        ' ends. Losing the connection leaves the whole loop via Exit Do.
        Do While update
            ready = (countDownloadFiles() = anz_soll)
            If ready Or anz_geprueft >= 3 Then Exit Do
            anz_geprueft += 1
            If anz_geprueft > 1 Then addMsg(anz_geprueft & ". Versuch - Nachladen fehlender Dateien ..." & vbCrLf)

            ' po numbers files across both lists, so the log reads 1..anz_soll in order, point
            ' files first.
            Dim po = 0

            For Each dl_file As String In FILELIST_POINT                                                'Download PUNKTE-Dateien
                If Not IsINConnected(True) Then Exit Do

                po += 1
                addMsg("Download " & po & "/" & anz_soll & ": " & dl_file & " ... ")
                ' Present files are skipped without a download and are not counted in
                ' anz_erfolgreich_DL.
                If File.Exists(LocalDir & "\" & dl_file) Then
                    addMsg("bereits vorhanden" & vbCrLf)
                    Continue For
                End If

                If downloadIfMissing(dl_file) Then
                    addMsg("OK" & vbCrLf)
                    anz_erfolgreich_DL = anz_erfolgreich_DL + 1
                Else
                    addMsg("FEHLER!" & vbCrLf)
                End If
            Next
            For Each dl_file As String In FILELIST_MEDIA                                                'Download MEDIA-Dateien
                If Not IsINConnected(True) Then Exit Do

                po += 1
                addMsg("Download " & po & "/" & anz_soll & ": " & dl_file & " ... ")
                If File.Exists(LocalDir & "\" & dl_file) Then
                    addMsg("bereits vorhanden" & vbCrLf)
                    Continue For
                End If

                If downloadIfMissing(dl_file) Then
                    addMsg("OK" & vbCrLf)
                    anz_erfolgreich_DL = anz_erfolgreich_DL + 1
                Else
                    addMsg("FEHLER!" & vbCrLf)
                End If
            Next

            addMsg(vbCrLf)
        Loop

Fertig:
        ' Touching InfoFile records when the last check ran. Main_Load disables Install when this
        ' timestamp is older than 7 days.
        If (update Or Local_Version >= Remote_Version) AndAlso File.Exists(LocalDir & "\" & InfoFile) Then
            Dim fil = New FileInfo(LocalDir & "\" & InfoFile)
            fil.LastWriteTime = DateTime.Now                                     'Letzte Update-Ausführung festhalten
        End If

        ' Install requires a complete download, a local version not below the remote one in text
        ' order, and a non-empty local version.
        ready = ((countDownloadFiles() = (FILELIST_POINT.Count + FILELIST_MEDIA.Count)) And (Local_Version >= Remote_Version) And Local_Version > "")
        Install.Enabled = ready
        If ready Then
            ' anz_erfolgreich_DL tells apart a run that fetched nothing from one that completed
            ' the set.
            If anz_erfolgreich_DL = 0 Then
                addMsg("Dateien von v" & Local_Version & " sind bereits vollständig - OK" & vbCrLf & vbCrLf)
            Else
                addMsg("Dateien von v" & Local_Version & " wurden vollständig heruntergeladen - OK" & vbCrLf & vbCrLf)
            End If
            Exit Sub
        End If

        addMsg("ACHTUNG: Dateien von v" & Local_Version & " sind unvollständig - FEHLER!" & vbCrLf & vbCrLf)
    End Sub

    Private Sub Install_Click(sender As Object, e As EventArgs) Handles Install.Click

        'related card type dictates which files to copy to the card
        Dim objDriveInfo As DriveInfo = Me.getValbetiaCardDrive()
        ' Any list entry whose card path equals the running executable is not copied over itself.
        Dim app_temp_file_path As String = Application.ExecutablePath

        If objDriveInfo Is Nothing Then
            MsgBox("Legen Sie zuerst eine Valbetia-PUNKTE-Karte oder Valbetia-MEDIA-Karte in Ihren Kartenleser ein." & vbCrLf & vbCrLf & "Das Programm wird je nach eingelegtem Kartentyp die jeweils richtigen Dateien aufspielen.",
                   MsgBoxStyle.Critical,
                   "Keine VALBETIA-Karte eingelegt")
            Exit Sub
        End If

        ' 536870912 bytes is 512 MB. Only a card above that size with a MEDIA folder counts as a
        ' media card, and everything else is handled as a point card. And evaluates both sides.
        Dim is_media = (objDriveInfo.TotalSize > 536870912) And Directory.Exists(objDriveInfo.Name & "\MEDIA")   'mind. 0.5GB Größe und media-Ordner vorhanden - Valbetia-Karte MEDIA
        Dim is_point = Not is_media                                                                             'sonst PUNKTE-Karte

        'Prüfen, ob Karte beschreibbar - sonst macht auch weiterarbeiten keinen Sinn
        Try
            ' A probe write and delete at the card root. Any exception is reported as write
            ' protection.
            File.WriteAllText(objDriveInfo.RootDirectory.FullName & "\test", "test")
            File.Delete(objDriveInfo.RootDirectory.FullName & "\test")
        Catch ex As Exception
            MsgBox("Die eingelegte " & If(is_point, "Punkte", "Media") & "-Karte ist schreibgeschützt." & vbCrLf & vbCrLf & "Bitte entfernen Sie den Schreibschutz, indem Sie den weißen Schalter nach vorne in Richtung der Kontakte schieben. ",
                   MsgBoxStyle.Critical,
                   "Karte ist schreibgeschützt")
            Exit Sub
        End Try

        ' Called only once the card is known to be writable.
        CardData.retrieveCardData(objDriveInfo)
        CardData.logUpdate(If(is_point, "P", "M"))

        Dim FILELIST As Collection
        ' Only one list is installed per card, chosen by card type.
        FILELIST = If(is_point, FILELIST_POINT, FILELIST_MEDIA)

        addMsg(If(is_point, "PUNKTE", "MEDIA") & "-Karte in Laufwerk " & objDriveInfo.Name & " gefunden" & vbCrLf)

        Dim anz_dl As Integer = FILELIST.Count
        Dim anz_copy = 0

        If anz_dl = 0 Then
            addMsg("Keine Dateien für " & If(is_point, "PUNKTE", "MEDIA") & "-Karte zu kopieren - ENDE" & vbCrLf & vbCrLf)
            Exit Sub
        End If

        'Alte Update-Dateien von der Karte entfernen
        Dim local_version_nr As Integer = CInt(Replace(Replace(Local_Version, "v", ""), ".", ""))   'z.B. "1.8.1.1" => 1811
        Dim update_file As String() = Directory.GetFiles(objDriveInfo.RootDirectory.Name,
                                        "update_*")
        For i As Integer = 0 To update_file.Length - 1
            Try
                ' The last three characters of each update_* path are read as a number. Files
                ' whose number is not above local_version_nr are deleted. Names whose ending is
                ' not numeric throw inside the Try and are left alone.
                If CInt(Microsoft.VisualBasic.Right(update_file(i), 3)) <= local_version_nr Then
                    addMsg("Lösche alte Update-Datei " & System.IO.Path.GetFileName(update_file(i)) & vbCrLf)
                    System.IO.File.Delete(update_file(i))
                End If
            Catch
            End Try
        Next
        showCardRemovalWarning("")

        'Prüfen auf ausreichend freien Speicherplatz auf Karte, inkl. Bereinigung alter Dateien (AUCH PUNKTE!)
        Dim step_cleanup As Short = 0
        Dim speicher_frei As Long
        Dim speicher_update As Long
        Do
            speicher_frei = objDriveInfo.TotalFreeSpace
            speicher_update = 0

            For Each fname As String In FILELIST
                fname = fname.Replace("/", "\")
                If File.Exists(objDriveInfo.RootDirectory.Name & "\" & fname) Then
                    ' The Double product is converted implicitly back to Long on assignment.
                    speicher_frei += New FileInfo(objDriveInfo.RootDirectory.Name & "\" & fname).Length * 1.0005
                End If
                speicher_update += New FileInfo(LocalDir & "\" & fname).Length * 1.0005
            Next

            If speicher_update <= speicher_frei Then Exit Do
            If (is_media) And (step_cleanup = 0) Then
                cleanupMediaCard12()
                step_cleanup += 1
            ElseIf (is_media) And (step_cleanup = 1) Then
                cleanupMediaCardAudio()
                step_cleanup += 1
            Else
                Exit Do
            End If
        Loop

        If speicher_update > speicher_frei Then
            ' The shortfall is shown in MB with a minimum of 1. Example: 200 KB missing gives 0.2,
            ' raised to 1 by Max, so "1 MB fehlen" is shown.
            Dim fehlen_mb As Short = Math.Max(Math.Round((speicher_update - speicher_frei) / 1024 / 1024, 1), 1)
            MsgBox("Es ist nicht genug freier Speicherplatz auf der Karte vorhanden. " & vbCrLf & fehlen_mb & " MB fehlen.",
                   MsgBoxStyle.Critical,
                   "Nicht genug Speicherplatz auf der Karte")
            addMsg("Nicht genug freier Speicherplatz auf der Karte: " & fehlen_mb & " MB fehlen!" & vbCrLf)
            addMsg("> > > > DIESE KARTE KANN SO NICHT IM VALBETIA VEWENDET WERDEN < < < <" & vbCrLf & vbCrLf)
            showCardRemovalWarning("")
            Exit Sub
        End If
        Application.DoEvents()
        ' The warning stays visible for the whole copy loop and is cleared on every exit path
        ' below.
        showCardRemovalWarning("Neue Dateien werden kopiert - Karte nicht entfernen!")

        For Each fname As String In FILELIST
            fname = fname.Replace("/", "\")
            ' Example: root "E:\" plus "media\1\a.jpg" gives "E:\media\1\a.jpg". Any doubled
            ' backslash is collapsed.
            Dim fname_local As String = Replace(objDriveInfo.RootDirectory.Name & fname, "\\", "\")
            anz_copy += 1

            ' The comparison ignores case, so the running executable is never overwritten.
            If String.Compare(app_temp_file_path, fname_local, True) = 0 Then
                addMsg("Kopiere Datei " & anz_copy & "/" & anz_dl & " ... - bereits vorhanden" & vbCrLf)
                Continue For
            End If

            Try
                addMsg("Kopiere Datei " & anz_copy & "/" & anz_dl & " ... ")

                ' Media files with the same length and a write time within 10 seconds count as
                ' unchanged. This relies on downloadIfMissing having set the server time. Point
                ' files are always recopied.
                If (is_media) And File.Exists(fname_local) Then
                    Dim fil_x As New FileInfo(fname_local)
                    Dim fil_y As New FileInfo(LocalDir & "\" & fname)
                    If Math.Abs((fil_x.LastWriteTime - fil_y.LastWriteTime).TotalSeconds) < 10 And fil_x.Length = fil_y.Length Then
                        addMsg(" - bereits vorhanden" & vbCrLf)
                        Continue For
                    End If
                End If

                Try
                    File.Delete(fname_local)        'die Datei löschen, da sonst bei Änderungen an der originalen Datei (bsp. xml-Kommentar) keine Ersetzung stattfindet obwohl sich das Datum ändert
                Catch 'einfach nur ignorieren, kommt z.B. wenn datei nicht exist.
                End Try

                ' AllDialogs shows the shell progress. A user cancel throws, which lands in the
                ' Catch below. There the half-copied file is removed and the install is aborted.
                FileIO.FileSystem.CopyFile(LocalDir & "\" & fname, fname_local, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
                addMsg("- OK" & vbCrLf)
            Catch
                addMsg(" abgebrochen, Dateien sind unvollständig - FEHLER" & vbCrLf)
                Try
                    File.Delete(fname_local) 'noch halbkopiertes File wieder entfernen, damit keine inkompatibilitäten entstehen.
                Catch
                End Try
                addMsg("> > > > DIESE KARTE KANN SO NICHT IM VALBETIA VEWENDET WERDEN < < < <" & vbCrLf & vbCrLf)
                showCardRemovalWarning("")
                Exit Sub
            End Try
        Next

        showCardRemovalWarning("")
        Application.DoEvents()
        addMsg("Alle Dateien kopiert, Karte ist fertig - OK" & vbCrLf & vbCrLf)
        ' The sound signals success only. Every failure path has already exited.
        System.Media.SystemSounds.Asterisk.Play()
    End Sub

    Private Sub Main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only matters in /UCHECK mode. It ends the process after the background check unless the
        ' user asks to open the manager.
        Dim exit_after_check As Boolean = True                             'Programm nach der Hintergrundprüfung beenden

        ' Only the write date of this file matters. A file written today suppresses further
        ' reminders until the next day.
        Dim update_status_text As String = TempDir & "\Valbetia_Next_UCheck.txt"        'Statusdatei: Erinnerung für den heutigen Tag unterdrücken
        ' /UCHECK as the first argument selects the silent background check.
        If Environment.GetCommandLineArgs().GetUpperBound(0) > 0 AndAlso Environment.GetCommandLineArgs()(1).ToUpper = "/UCHECK" Then
            If File.Exists(update_status_text) Then
                ' A marker from an earlier day is discarded, so today's check runs. A marker from
                ' today closes the program at once.
                If DateTime.Now.Date <> File.GetLastWriteTime(update_status_text).Date Then
                    File.Delete(update_status_text)
                Else
                    Me.Close()
                    Application.Exit()
                    Exit Sub
                End If
            End If

            ' The remote check runs first, and the local check second. The shared fields end up
            ' holding the local release, which the interactive part below then also rereads.
            Dim remote_version_silent As String = checkForRemoteUpdate(True)
            Dim local_version_silent As String = checkForLocalUpdate()

            ' Text comparison. An empty remote version, when offline, never exceeds the local one,
            ' so no prompt appears.
            If (remote_version_silent > local_version_silent) Then
                If MsgBox("Für Ihre VALBETIA-Führerscheintrainer liegt ein neues Update vor." & vbCrLf _
                                    & vbCrLf _
                                    & "Sie können das Update ab sofort herunterladen und ggf. zu einem späteren Zeitpunkt auf Ihre Karten installieren." & vbCrLf _
                                    & vbCrLf _
                                    & "OK = Valbetia-UpdateManager starten      Abbrechen = morgen erneut erinnern",
                                MsgBoxStyle.OkCancel,
                                "Benachrichtigung vom VALBETIA-UpdateManager") = MsgBoxResult.Cancel Then
                    ' Cancel writes today's marker, which silences reminders for the rest of the
                    ' day.
                    My.Computer.FileSystem.WriteAllText(update_status_text, "1", False)
                    exit_after_check = True
                Else
                    exit_after_check = False
                End If
            End If


            If exit_after_check Then
                Me.Close()
                Application.Exit()
                Exit Sub
            End If
        End If

        ' Relocation is skipped under a debugger. Otherwise this call may start the Temp copy and
        ' close this instance.
        If Debugger.IsAttached = False Then Call relocateAndRelaunch()
        AppVersion.Text = Microsoft.VisualBasic.Left(Application.ProductVersion, 3)

        Dim LV As String
        Dim wartung_faellig As Boolean = False                              'Mehr als 7 tage her, letztes Update gecheckt?
        Dim ready As Boolean = False

        ' Removes a partial download left by a previous run before completeness is counted.
        cleanupDownloads()
        LV = checkForLocalUpdate()
        Local_Version = LV
        If LV > "" Then
            ' Maintenance is due when InfoFile was last touched more than 7 days ago. Check_Click
            ' refreshes that time.
            wartung_faellig = (DateTime.Compare(File.GetLastWriteTime(LocalDir & "\" & InfoFile), DateTime.Now.AddDays(-7)) < 0)
            ready = ((countDownloadFiles() = (FILELIST_POINT.Count + FILELIST_MEDIA.Count)))
        End If
        ' Install stays enabled only with a stored version, a check within 7 days, and all listed
        ' files present.
        If LV = "" Or wartung_faellig Or Not ready Then Install.Enabled = False

        If LV = "" Or Not ready Then
            addMsg("Kein gültiges Valbetia-Update auf dem PC gespeichert. Bitte zuerst nach neuem Update suchen!" & vbCrLf & vbCrLf)
        Else
            Local_Version = LV
            addMsg("Auf dem PC gespeichert: Version " & Local_Version & vbCrLf)

            If wartung_faellig Then
                addMsg("Letzter Update-Check älter als 7 Tage, bitte zuerst nach neuem Update suchen!" & vbCrLf & vbCrLf)
            ElseIf ready Then
                addMsg("Dateien sind vollständig - OK" & vbCrLf & vbCrLf)
            Else
                addMsg("ACHTUNG: Dateien sind unvollständig, bitte neu herunterladen!" & vbCrLf & vbCrLf)
            End If
        End If

        setUpdateMenuStatus()
    End Sub

    Private Sub AlleDownloadsLöschenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AlleDownloadsLöschenToolStripMenuItem.Click
        If MsgBox("Sollen alle heruntergeladenen Dateien gelöscht werden ?", MsgBoxStyle.YesNo, "Löschung bestätigen") <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        Try
            ' Removes the whole download folder, including both info files. Errors, such as a
            ' missing folder, are ignored.
            FileIO.FileSystem.DeleteDirectory(LocalDir, FileIO.DeleteDirectoryOption.DeleteAllContents)
        Catch
        End Try
        addMsg("Alle Downloads wurden gelöscht - bitte nach neuem Update suchen!" & vbCrLf & vbCrLf)
        ' Clearing both versions keeps the form's state consistent with the empty folder until the
        ' next check.
        Local_Version = ""
        Remote_Version = ""
        Install.Enabled = False
    End Sub

    Private Sub DownloadVerzeichnisÖffnenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DownloadVerzeichnisÖffnenToolStripMenuItem.Click
        Try
            Process.Start(LocalDir)
        Catch
        End Try
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BeendenToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub BenachrichtigungToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BenachrichtigungToolStripMenuItem.Click
        Const minWinVer = "6.1"
        If Environment.OSVersion.Version.ToString < minWinVer Then
            MsgBox("Diese Funktion steht nur auf Systemen mit Windows7 oder höher zur Verfügung.",
                    MsgBoxStyle.Information Or MsgBoxStyle.OkOnly Or MsgBoxStyle.DefaultButton1,
                    Nothing)
            Exit Sub
        End If

        'Prüfen, ob bereits aktiv und wie weiter machen
        If Not UpdateCheckTask.exists Then
            If MsgBox("Das Programm kann Sie benachrichtigen, sobald neue Updates für Ihre THEOs vorliegen." &
                  " Diese Prüfung geschieht mehrmals täglich im Hintergrund und nur wenn Ihr PC gerade mit dem Internet verbunden ist." & vbCrLf &
                  vbCrLf &
                  "Möchten Sie die automatische Benachrichtigung jetzt aktivieren?" & vbCrLf &
                  vbCrLf &
                  "Falls notwendig, bestätigen Sie die nachfolgenden Sicherheitsabfrage.",
                  MsgBoxStyle.OkCancel,
                  "VALBETIA Update-Benachrichtigungen verwalten") = MsgBoxResult.Ok Then
                UpdateCheckTask.create()
            End If
        Else
            If MsgBox("Das Programm benachrichtigt Sie, sobald neue Updates für Ihre THEOs vorliegen." &
                  " Diese Prüfung geschieht mehrmals täglich im Hintergrund und nur wenn Ihr PC gerade mit dem Internet verbunden ist." & vbCrLf &
                  vbCrLf &
                  "Möchten Sie die automatische Benachrichtigung wieder abschalten?" & vbCrLf &
                  vbCrLf &
                  "Falls notwendig, bestätigen Sie die nachfolgenden Sicherheitsabfrage.",
                  MsgBoxStyle.OkCancel,
                  "VALBETIA Update-Benachrichtigungen verwalten") = MsgBoxResult.Ok Then
                UpdateCheckTask.delete()
            End If
        End If
        setUpdateMenuStatus()
    End Sub

    Private Sub setUpdateMenuStatus()
        ' Any " = ..." suffix is cut from the current text before the new state is appended.
        ' Example: "Benachrichtigung = aus" becomes "Benachrichtigung", then "Benachrichtigung =
        ' an".
        Dim musterText As String = UpdateMenuItem.Text
        Dim p As Short = musterText.IndexOf(" = ")
        If p >= 0 Then
            musterText = musterText.Substring(0, p)
        End If

        If UpdateCheckTask.exists Then
            musterText &= " = an"
        Else
            musterText &= " = aus"
        End If
        UpdateMenuItem.Text = musterText
    End Sub

    Private Sub cleanupMediaCard12()
        showCardRemovalWarning("Alte Dateien werden gelöscht - Karte nicht entfernen!")
        addMsg("Zu wenig Speicherplatz - lösche veraltete Bild-/Video-Dateien ..." & vbCrLf)
        ' The card drive is looked up again rather than passed in, so the same PALM-folder rule
        ' decides which drive is cleaned.
        Dim base_dir As String = getValbetiaCardDrive().ToString()
        Dim dir1 As String = Path.Combine(base_dir, "MEDIA/1")
        Dim dir2 As String = Path.Combine(base_dir, "MEDIA/2")
        Dim f1 = FileIO.FileSystem.GetFiles(dir1, FileIO.SearchOption.SearchAllSubDirectories)
        Dim f2 = FileIO.FileSystem.GetFiles(dir2, FileIO.SearchOption.SearchAllSubDirectories)

        ' Keeps only base names without folder or extension. A listed "media/1/abc.jpg" therefore
        ' protects every file named abc, with any extension, in both MEDIA/1 and MEDIA/2.
        Dim Need As New System.Collections.ObjectModel.Collection(Of String)

        For Each fobj In FILELIST_MEDIA
            Need.Add(Path.GetFileNameWithoutExtension(fobj))
        Next

        For Each fname As String In f1
            Dim pname = Path.GetFileNameWithoutExtension(fname)
            If Not Need.Contains(pname) Then
                Try
                    ' Files that cannot be deleted are skipped silently. The space loop in
                    ' Install_Click simply re-measures afterwards.
                    File.Delete(fname)
                Catch
                End Try
            End If
        Next
        For Each fname As String In f2
            Dim pname = Path.GetFileNameWithoutExtension(fname)
            If Not Need.Contains(pname) Then
                Try
                    File.Delete(fname)
                Catch
                End Try
            End If
        Next
        showCardRemovalWarning("")
    End Sub

    Private Sub cleanupMediaCardAudio()
        System.Media.SystemSounds.Hand.Play()
        ' Audio is deleted only after the user confirms with OK. Either way, the warning is
        ' cleared and Install_Click re-measures free space.
        If MsgBox("Die neuen Bild- und Videodateien benötigen mehr Platz auf der Karte, als momentan vorhanden ist." & vbCrLf _
                            & vbCrLf _
                            & "Durch Löschen der Audio-Dateien wird genug Speicher frei. Die Audio-Ausgabe ist danach grundsätzlich nicht mehr möglich, sie deckt aber Stand 2018 ohnehin nur noch 70-80% der Texte ab." & vbCrLf _
                            & vbCrLf _
                            & "Falls Sie hin und wieder Audio für einen Fahrschüler benötigen, empfehlen wir Ihnen unsere App. Dort können alle Texte automatisch vorgelesen werden.",
                      MsgBoxStyle.OkCancel,
                      "Speicherplatz auf der Karte ist knapp") = MsgBoxResult.Ok Then
            Try
                showCardRemovalWarning("Audio-Dateien werden gelöscht - Karte nicht entfernen!")
                addMsg("Lösche ca. 7000 Audio-Dateien, Dauer ca. 3-5 Minuten ..." & vbCrLf)
                Dim audio_dir As String = Path.Combine(getValbetiaCardDrive().ToString(), "MEDIA\AUDIO")
                ' Deletes the whole MEDIA\AUDIO tree recursively. Any error is swallowed.
                Directory.Delete(audio_dir, True)

            Catch
            End Try
        End If
        showCardRemovalWarning("")
    End Sub

    Private Sub showCardRemovalWarning(txt As String)
        ' An empty or Nothing text hides the panel and label. Any other text shows them with that
        ' message.
        StatusPanel.Enabled = Not String.IsNullOrEmpty(txt)
        StatusPanel.Visible = Not String.IsNullOrEmpty(txt)
        StatusLabel.Visible = Not String.IsNullOrEmpty(txt)

        StatusLabel.Text = If(String.IsNullOrEmpty(txt), "", txt)
        ' DoEvents lets the form repaint right away, since the card operations run synchronously
        ' on the UI thread.
        Application.DoEvents()
    End Sub

End Class
