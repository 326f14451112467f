''' <summary>
''' Tests that drive the Main form end to end. The constructor calls Reset, so each test starts with
''' empty local, server and HOME folders. A test writes an update.txt and its files with
''' WriteUpdate, arms Answer before the click that opens a modal dialog, and then checks Msg.Text,
''' Install.Enabled and the local files. The background-check test instead starts the executable
''' under mono with /UCHECK and uses xdotool to spot and dismiss its notification window.
''' </summary>
Public Class DownloadTests
    Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Maps a path relative to the update, such as "PALM/fragen.pdb", into LocalDir.
    ''' </summary>
    Private Function Local(f As String) As String
        Return Path.Combine(LocalDir, f)
    End Function

    <Fact>
    Sub DownloadFetchesEveryFileAndANewerVersionReplacesTheOlder()
        Dim outside = Path.Combine(Temp, "Valbetia_ausserhalb.txt")
        File.Delete(outside)
        ' The last entry points one level above the update folder; assertion 83 checks that no
        ' file appears next to the folder in Temp.
        WriteUpdate(ServerDir, "4.2.0", "PALM/fragen.pdb", "MEDIA/1/alt.xml", "../Valbetia_ausserhalb.txt")
        Using f = ShowMain()
            ' Answer must be armed before the click, because the click blocks in a modal dialog
            ' until the timer presses "Herunterladen".
            Answer("Herunterladen")
            f.Check.PerformClick()
            Assert.Contains("Dateien von v4.2.0 wurden vollständig heruntergeladen - OK", f.Msg.Text)
            Assert.True(f.Install.Enabled)
            Assert.True(File.Exists(Local("MEDIA/1/alt.xml")))
            Assert.False(File.Exists(outside))
            Dim served = File.GetLastWriteTimeUtc(Path.Combine(ServerDir, "PALM/fragen.pdb"))
            ' The expected time drops sub-second ticks: served.Ticks Mod TicksPerSecond is
            ' removed, so 12:00:05.734 becomes 12:00:05, and the local copy must carry the
            ' server's write time at one-second precision.
            Assert.Equal(served.AddTicks(-served.Ticks Mod TimeSpan.TicksPerSecond), File.GetLastWriteTimeUtc(Local("PALM/fragen.pdb")))

            WriteUpdate(ServerDir, "4.2.1", "PALM/fragen.pdb", "MEDIA/1/neu.xml")
            Answer("Herunterladen")
            f.Check.PerformClick()
            Assert.Contains("Dateien von v4.2.1 wurden vollständig heruntergeladen - OK", f.Msg.Text)
            Assert.False(File.Exists(Local("MEDIA/1/alt.xml")))
            Assert.True(File.Exists(Local("MEDIA/1/neu.xml")))
            ' WriteUpdate writes the version and path into each file, so this content proves that
            ' fragen.pdb was replaced by the 4.2.1 copy.
            Assert.Equal("4.2.1 PALM/fragen.pdb", File.ReadAllText(Local("PALM/fragen.pdb")))
            Assert.Contains("VERSION = 4.2.1", File.ReadAllText(Local("update.txt")))
        End Using
    End Sub

    <Fact>
    Sub AFileTheServerLacksLeavesTheUpdateIncomplete()
        WriteUpdate(ServerDir, "4.2.1", "PALM/fragen.pdb", "MEDIA/1/fragen.xml")
        ' The file is deleted after WriteUpdate, so update.txt still lists it although the server
        ' cannot deliver it.
        File.Delete(Path.Combine(ServerDir, "MEDIA/1/fragen.xml"))
        Using f = ShowMain()
            Answer("Herunterladen")
            f.Check.PerformClick()
            Assert.Contains("Dateien von v4.2.1 sind unvollständig - FEHLER!", f.Msg.Text)
            Assert.False(f.Install.Enabled)
        End Using
    End Sub

    <Fact>
    Sub WithoutUpdateInfoOnTheServerNothingIsReady()
        Using f = ShowMain()
            ' Reset leaves the server folder empty, so there is no update.txt and the dialog only
            ' offers OK.
            Answer("OK")
            f.Check.PerformClick()
            Assert.Contains("Es steht momentan kein neues Update zum Download zur Verfügung", f.Msg.Text)
            Assert.False(f.Install.Enabled)
        End Using
    End Sub

    <Fact>
    Sub CancellingTheUpdateDialogDownloadsNothing()
        WriteUpdate(ServerDir, "4.2.1", "PALM/fragen.pdb")
        Using f = ShowMain()
            ' Answer records the title of each dialog it answers; a single title shows that no
            ' further dialog followed the cancel.
            Dim titles = Answer("Abbrechen")
            f.Check.PerformClick()
            Assert.Equal({"Informationen zum aktuellen Update"}, titles)
            Assert.False(File.Exists(Local("PALM/fragen.pdb")))
            Assert.False(f.Install.Enabled)
        End Using
    End Sub

    <Fact>
    Sub DeletingAllDownloadsEmptiesTheLocalFolder()
        WriteUpdate(LocalDir, "4.2.1", "PALM/fragen.pdb")
        Using f = ShowMain()
            Assert.True(f.Install.Enabled)
            Answer("Yes")
            f.AlleDownloadsLöschenToolStripMenuItem.PerformClick()
            Assert.False(Directory.Exists(LocalDir))
            Assert.False(f.Install.Enabled)
        End Using
    End Sub

    'Startet das Programm mit /UCHECK und beantwortet seine Frage mit Escape (Abbrechen); gibt zurück, ob es gefragt hat
    Private Function BackgroundCheck() As Boolean
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(Main).Assembly.Location), "LantaFen.exe")
        Dim asked = False
        Using p = Process.Start(New ProcessStartInfo("mono", exe & " /UCHECK") With {.UseShellExecute = False})
            ' Sixty waits of 500 ms give the run about 30 seconds before it is killed and a
            ' TimeoutException is thrown.
            For i = 1 To 60
                If p.WaitForExit(500) Then Return asked
                ' xdotool search exits with 0 once a window with this title exists; asked keeps
                ' Escape from being sent more than once.
                If Not asked AndAlso Xdotool("search --name ""Benachrichtigung vom VALBETIA""") = 0 Then
                    asked = True
                    Xdotool("search --name ""Benachrichtigung vom VALBETIA"" key --window %1 Escape")
                End If
            Next
            p.Kill()
        End Using
        Throw New TimeoutException("/UCHECK endet nicht")
    End Function

    Private Function Xdotool(args As String) As Integer
        Using x = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            x.WaitForExit()
            Return x.ExitCode
        End Using
    End Function

    <Fact>
    Sub BackgroundCheckAsksForANewerUpdateOncePerDay()
        WriteUpdate(ServerDir, "4.2.1", "PALM/fragen.pdb")
        Assert.True(BackgroundCheck())
        ' Deleting the status file lets the next run check again.
        File.Delete(StatusFile)

        WriteUpdate(LocalDir, "4.2.1", "PALM/fragen.pdb")
        WriteUpdate(ServerDir, "4.2.1", "PALM/fragen.pdb")
        ' The same version locally and on the server produces no question and no status file.
        Assert.False(BackgroundCheck())
        Assert.False(File.Exists(StatusFile))

        WriteUpdate(ServerDir, "4.2.2", "PALM/fragen.pdb")
        Assert.True(BackgroundCheck())
        Assert.True(File.Exists(StatusFile))
        ' Right after a run that asked and wrote the status file, a second run does not ask.
        Assert.False(BackgroundCheck())
    End Sub
End Class
