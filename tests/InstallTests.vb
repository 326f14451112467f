''' <summary>
''' Tests the install log and the guard before installing. Each logUpdate call appends one line with
''' the timestamp, the card type and the drive data taken by retrieveCardData. Clicking Install
''' without an inserted card only shows a dialog and creates no log file.
''' </summary>
Public Class InstallTests
    Sub New()
        Reset()
    End Sub

    <Fact>
    Sub LogUpdateRecordsTheCardOfEachInstall()
        Dim drive As New DriveInfo(Path.GetPathRoot(Temp))
        CardData.retrieveCardData(drive)
        CardData.logUpdate("P")
        CardData.logUpdate("M")
        Dim lines = File.ReadAllLines(LogFile)
        Assert.Equal(2, lines.Length)
        Assert.Contains(";P;" & drive.Name & ";", lines(0))
        Assert.Contains(";M;" & drive.Name & ";", lines(1))
        ' TotalSize is the last field of each line.
        Assert.EndsWith(";" & drive.TotalSize, lines(1))
    End Sub

    <Fact>
    Sub InstallWithoutACardAsksForOneAndLogsNothing()
        WriteUpdate(LocalDir, "4.2.1", "PALM/fragen.pdb")
        Using f = ShowMain()
            Dim titles = Answer("OK")
            f.Install.PerformClick()
            Assert.Equal({"Keine VALBETIA-Karte eingelegt"}, titles)
        End Using
        Assert.False(File.Exists(LogFile))
    End Sub
End Class
