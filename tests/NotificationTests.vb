''' <summary>
''' Toggles update notification through the menu and checks the scheduled task, which appears under
''' the test HOME as a file holding its command. Cancel leaves notification off with no file. OK
''' switches it on and stores the quoted executable path with /UCHECK. A second OK switches it off
''' and removes the file.
''' </summary>
Public Class NotificationTests
    Sub New()
        Reset()
    End Sub

    <Fact>
    Sub ManagingNotificationsSwitchesTheScheduledCheck()
        Dim task = Path.Combine(Home, ".schtasks", "Valbetia_UpdateCheck")
        Using f = ShowMain()
            Answer("Cancel")
            f.BenachrichtigungToolStripMenuItem.PerformClick()
            Assert.Equal("Update-Benachrichtigung = aus", f.UpdateMenuItem.Text)
            Assert.False(File.Exists(task))

            Answer("OK")
            f.BenachrichtigungToolStripMenuItem.PerformClick()
            Assert.Equal("Update-Benachrichtigung = an", f.UpdateMenuItem.Text)
            Assert.Equal("""" & Application.ExecutablePath & """ /UCHECK", File.ReadAllText(task).Trim())

            Answer("OK")
            f.BenachrichtigungToolStripMenuItem.PerformClick()
            Assert.Equal("Update-Benachrichtigung = aus", f.UpdateMenuItem.Text)
            Assert.False(File.Exists(task))
        End Using
    End Sub
End Class
