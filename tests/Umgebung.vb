<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'Was die Tests brauchen, gestartet mit stubs/run wie im README: den Ordner, den der Update-Server-Stand-in dort
'bereitstellt, ein eigenes HOME für den schtasks-Stand-in, und das Beantworten modaler Dialoge
Friend Module Umgebung
    Friend ReadOnly Temp As String = My.Computer.FileSystem.SpecialDirectories.Temp
    Friend ReadOnly LocalDir As String = Path.Combine(Temp, "Valbetia_Update")
    Friend ReadOnly ServerDir As String = Path.Combine(Environment.GetEnvironmentVariable("VALBETIA_SERVER_DIR"), "update")
    Friend ReadOnly Home As String = Path.Combine(Temp, "Valbetia_Testhome")
    Friend ReadOnly StatusFile As String = Path.Combine(Temp, "Valbetia_Next_UCheck.txt")
    Friend ReadOnly LogFile As String = Path.Combine(Temp, "Valbetia_Update_Log.txt")
    Private ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding("ISO-8859-1")

    Sub New()
        Environment.SetEnvironmentVariable("HOME", Home)
        'Main_Load startet das Programm aus dem Temp-Ordner neu; ein Ordner unter dem Namen der Kopie lässt es hier bleiben
        Directory.CreateDirectory(Path.Combine(Temp, Path.GetFileName(Application.ExecutablePath)))
    End Sub

    'Leert die lokalen Downloads, den Server, die Status- und Protokolldatei und die geplanten Aufgaben
    Friend Sub Reset()
        For Each d In {LocalDir, ServerDir, Home}
            If Directory.Exists(d) Then Directory.Delete(d, True)
        Next
        File.Delete(StatusFile)
        File.Delete(LogFile)
        Directory.CreateDirectory(ServerDir)
    End Sub

    'Schreibt ein update.txt der Version mit diesen Dateien in den Ordner, und die Dateien dazu
    Friend Sub WriteUpdate(dir As String, version As String, ParamArray files() As String)
        Dim info = "VERSION = " & version & vbCrLf & "VALID_FROM = 1. Oktober 2026" & vbCrLf & "VALID_TILL = 31. März 2027" & vbCrLf
        For Each f In files
            info &= If(f.StartsWith("MEDIA"), "FILE_MEDIA = ", "FILE_POINT = ") & f & vbCrLf
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(dir, f)))
            File.WriteAllText(Path.Combine(dir, f), version & " " & f)
        Next
        File.WriteAllText(Path.Combine(dir, "update.txt"), info & "DESCRIPTION = Geänderte Fragen", Latin1)
    End Sub

    Friend Function ShowMain() As Main
        Dim f As New Main
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    'Beantwortet den nächsten modalen Dialog mit dem Knopf dieser Beschriftung; gibt seinen Titel zurück
    Friend Function Answer(button As String) As List(Of String)
        Dim titles As New List(Of String)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   Dim b = If(f.Modal AndAlso f.Visible, FindButton(f, button), Nothing)
                                   If b Is Nothing Then Continue For
                                   titles.Add(f.Text)
                                   t.Stop()
                                   b.PerformClick()
                                   Exit For
                               Next
                           End Sub
        t.Start()
        Return titles
    End Function

    Private Function FindButton(c As Control, text As String) As Button
        For Each child As Control In c.Controls
            If TypeOf child Is Button AndAlso child.Text = text AndAlso child.Visible Then Return child
            Dim b = FindButton(child, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function
End Module
