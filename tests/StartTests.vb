''' <summary>
''' Checks Msg and Install right after startup for three cases: nothing stored, a complete update
''' checked today, and an update.txt whose write time is eight days old. The eight-day case exceeds
''' seven days and leaves Install disabled.
''' </summary>
Public Class StartTests
    Sub New()
        Reset()
    End Sub

    <Theory>
    <InlineData(False, 0, "Kein gültiges Valbetia-Update auf dem PC gespeichert", False)>
    <InlineData(True, 0, "Dateien sind vollständig - OK", True)>
    <InlineData(True, 8, "Letzter Update-Check älter als 7 Tage", False)>
    Sub StartReportsTheUpdateStoredOnThePC(stored As Boolean, ageDays As Integer, expected As String, installEnabled As Boolean)
        If stored Then
            WriteUpdate(LocalDir, "4.2.1", "PALM/fragen.pdb", "MEDIA/1/fragen.xml")
            File.SetLastWriteTime(Path.Combine(LocalDir, "update.txt"), DateTime.Now.AddDays(-ageDays))
        End If
        Using f = ShowMain()
            Assert.Contains(expected, f.Msg.Text)
            Assert.Equal(installEnabled, f.Install.Enabled)
        End Using
    End Sub
End Class
