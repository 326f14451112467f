'Hintergrund-Prüfung auf neue Updates: eine Aufgabe der Windows-Aufgabenplanung (schtasks),
'die das Programm mehrmals täglich mit /UCHECK startet
Module UpdateCheckTask
    Private Const TaskName As String = "Valbetia_UpdateCheck"

    ''' <summary>
    ''' Exit code 0 from schtasks /Query means the task was found; any other code, including a
    ''' failed query, reads as absent.
    ''' </summary>
    Public ReadOnly Property exists As Boolean
        Get
            Dim p = Process.Start(New ProcessStartInfo("schtasks", "/Query /TN " & TaskName) With {.WindowStyle = ProcessWindowStyle.Hidden})
            p.WaitForExit()
            Return p.ExitCode = 0
        End Get
    End Property

    Public Sub create()
        ' Runs every four hours (HOURLY, modifier 4); /F overwrites an existing task, and the
        ' escaped quotes keep an executable path with spaces intact.
        Dim p = Process.Start(New ProcessStartInfo("schtasks", "/Create /F /SC HOURLY /MO 4 /TN " & TaskName & " /TR ""\""" & Application.ExecutablePath & "\"" /UCHECK""") With {.Verb = "runas", .WindowStyle = ProcessWindowStyle.Hidden})
        p.WaitForExit()
    End Sub

    Public Sub delete()
        ' /F deletes without asking for confirmation.
        Dim p = Process.Start(New ProcessStartInfo("schtasks", "/Delete /F /TN " & TaskName) With {.Verb = "runas", .WindowStyle = ProcessWindowStyle.Hidden})
        p.WaitForExit()
    End Sub
End Module
