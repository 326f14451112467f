<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Main
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Main))
        Me.Install = New System.Windows.Forms.Button()
        Me.Check = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Msg = New System.Windows.Forms.TextBox()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleDownloadsLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadVerzeichnisÖffnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.UpdateMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BenachrichtigungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusPanel = New System.Windows.Forms.Panel()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.AppVersion = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Install
        '
        Me.Install.Location = New System.Drawing.Point(277, 52)
        Me.Install.Name = "Install"
        Me.Install.Size = New System.Drawing.Size(210, 40)
        Me.Install.TabIndex = 1
        Me.Install.Text = "Update auf Karte installieren"
        Me.Install.UseVisualStyleBackColor = True
        '
        'Check
        '
        Me.Check.Location = New System.Drawing.Point(32, 52)
        Me.Check.Name = "Check"
        Me.Check.Size = New System.Drawing.Size(210, 40)
        Me.Check.TabIndex = 2
        Me.Check.Text = "Update suchen + herunterladen"
        Me.Check.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(29, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Schritt 1:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(274, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Schritt 2:"
        '
        'Msg
        '
        Me.Msg.BackColor = System.Drawing.Color.White
        Me.Msg.Cursor = System.Windows.Forms.Cursors.Default
        Me.Msg.ForeColor = System.Drawing.Color.Black
        Me.Msg.Location = New System.Drawing.Point(36, 111)
        Me.Msg.Multiline = True
        Me.Msg.Name = "Msg"
        Me.Msg.ReadOnly = True
        Me.Msg.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Msg.Size = New System.Drawing.Size(450, 195)
        Me.Msg.TabIndex = 5
        Me.Msg.UseSystemPasswordChar = True
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AlleDownloadsLöschenToolStripMenuItem, Me.DownloadVerzeichnisÖffnenToolStripMenuItem, Me.BeendenToolStripMenuItem})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.DateiToolStripMenuItem.Text = "Datei"
        '
        'AlleDownloadsLöschenToolStripMenuItem
        '
        Me.AlleDownloadsLöschenToolStripMenuItem.Name = "AlleDownloadsLöschenToolStripMenuItem"
        Me.AlleDownloadsLöschenToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.AlleDownloadsLöschenToolStripMenuItem.Text = "Alle Downloads löschen"
        '
        'DownloadVerzeichnisÖffnenToolStripMenuItem
        '
        Me.DownloadVerzeichnisÖffnenToolStripMenuItem.Name = "DownloadVerzeichnisÖffnenToolStripMenuItem"
        Me.DownloadVerzeichnisÖffnenToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.DownloadVerzeichnisÖffnenToolStripMenuItem.Text = "Download-Verzeichnis öffnen"
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.UpdateMenuItem})
        Me.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.MenuStrip1.Size = New System.Drawing.Size(514, 24)
        Me.MenuStrip1.TabIndex = 7
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'UpdateMenuItem
        '
        Me.UpdateMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BenachrichtigungToolStripMenuItem})
        Me.UpdateMenuItem.Name = "UpdateMenuItem"
        Me.UpdateMenuItem.Size = New System.Drawing.Size(156, 20)
        Me.UpdateMenuItem.Text = "Update-Benachrichtigung"
        '
        'BenachrichtigungToolStripMenuItem
        '
        Me.BenachrichtigungToolStripMenuItem.Name = "BenachrichtigungToolStripMenuItem"
        Me.BenachrichtigungToolStripMenuItem.Size = New System.Drawing.Size(235, 22)
        Me.BenachrichtigungToolStripMenuItem.Text = "Benachrichtigungen verwalten"
        '
        'StatusPanel
        '
        Me.StatusPanel.BackColor = System.Drawing.Color.Coral
        Me.StatusPanel.Controls.Add(Me.StatusLabel)
        Me.StatusPanel.Enabled = False
        Me.StatusPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusPanel.Location = New System.Drawing.Point(36, 312)
        Me.StatusPanel.Name = "StatusPanel"
        Me.StatusPanel.Size = New System.Drawing.Size(449, 28)
        Me.StatusPanel.TabIndex = 8
        Me.StatusPanel.Visible = False
        '
        'StatusLabel
        '
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.ForeColor = System.Drawing.Color.White
        Me.StatusLabel.Location = New System.Drawing.Point(0, 0)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(449, 28)
        Me.StatusLabel.TabIndex = 0
        Me.StatusLabel.Text = "Dateien werden kopiert - Karte nicht entfernen!"
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.StatusLabel.Visible = False
        '
        'AppVersion
        '
        Me.AppVersion.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.AppVersion.AutoSize = True
        Me.AppVersion.Location = New System.Drawing.Point(488, 8)
        Me.AppVersion.Name = "AppVersion"
        Me.AppVersion.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.AppVersion.Size = New System.Drawing.Size(24, 13)
        Me.AppVersion.TabIndex = 9
        Me.AppVersion.Text = "X.X"
        Me.AppVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(514, 340)
        Me.Controls.Add(Me.AppVersion)
        Me.Controls.Add(Me.StatusPanel)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.Msg)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Check)
        Me.Controls.Add(Me.Install)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(530, 375)
        Me.MinimumSize = New System.Drawing.Size(530, 375)
        Me.Name = "Main"
        Me.Text = "Valbetia-Updatemanager  -  für Punkte- und Media-Karten"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Install As Button
    Friend WithEvents Check As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Msg As TextBox
    Friend WithEvents DateiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AlleDownloadsLöschenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DownloadVerzeichnisÖffnenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BeendenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents StatusPanel As Panel
    Friend WithEvents StatusLabel As Label
    Friend WithEvents AppVersion As Label
    Friend WithEvents UpdateMenuItem As ToolStripMenuItem
    Friend WithEvents BenachrichtigungToolStripMenuItem As ToolStripMenuItem
End Class
