<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UpdateInfo
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
		Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
		Me.DL_Button = New System.Windows.Forms.Button()
		Me.Cancel_Button = New System.Windows.Forms.Button()
		Me.Msg = New System.Windows.Forms.Label()
		Me.Version = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Valid = New System.Windows.Forms.Label()
		Me.Info = New System.Windows.Forms.TextBox()
		Me.DL_Label = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1.SuspendLayout
        Me.SuspendLayout
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Controls.Add(Me.DL_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(15, 287)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(527, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'DL_Button
        '
        Me.DL_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.DL_Button.Location = New System.Drawing.Point(76, 3)
        Me.DL_Button.Name = "DL_Button"
        Me.DL_Button.Size = New System.Drawing.Size(110, 23)
        Me.DL_Button.TabIndex = 0
        Me.DL_Button.Text = "Herunterladen"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(340, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(110, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Abbrechen"
        '
        'Msg
        '
        Me.Msg.AutoSize = true
        Me.Msg.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Msg.Location = New System.Drawing.Point(15, 14)
        Me.Msg.Name = "Msg"
        Me.Msg.Size = New System.Drawing.Size(65, 16)
        Me.Msg.TabIndex = 1
        Me.Msg.Text = "Version:"
        '
        'Version
        '
        Me.Version.AutoSize = true
        Me.Version.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Version.Location = New System.Drawing.Point(91, 14)
        Me.Version.Name = "Version"
        Me.Version.Size = New System.Drawing.Size(48, 16)
        Me.Version.TabIndex = 2
        Me.Version.Text = "v4.0.0"
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label2.Location = New System.Drawing.Point(149, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "gültig im Zeitraum:"
        '
        'Valid
        '
        Me.Valid.AutoSize = true
        Me.Valid.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Valid.Location = New System.Drawing.Point(297, 14)
        Me.Valid.Name = "Valid"
        Me.Valid.Size = New System.Drawing.Size(237, 16)
        Me.Valid.TabIndex = 4
        Me.Valid.Text = "1. April 2014 - 30. November 2014"
        '
        'Info
        '
        Me.Info.BackColor = System.Drawing.Color.White
        Me.Info.Font = New System.Drawing.Font("Microsoft Sans Serif", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Info.Location = New System.Drawing.Point(10, 45)
        Me.Info.Multiline = true
        Me.Info.Name = "Info"
        Me.Info.ReadOnly = true
        Me.Info.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Info.Size = New System.Drawing.Size(532, 230)
        Me.Info.TabIndex = 6
        '
        'DL_Label
        '
        Me.DL_Label.AutoSize = true
        Me.DL_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.DL_Label.Location = New System.Drawing.Point(75, 295)
        Me.DL_Label.Name = "DL_Label"
        Me.DL_Label.Size = New System.Drawing.Size(139, 13)
        Me.DL_Label.TabIndex = 7
        Me.DL_Label.Text = "Alle Dateien bereits geladen"
        Me.DL_Label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Location = New System.Drawing.Point(10, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(532, 34)
        Me.Panel1.TabIndex = 8
        '
        'UpdateInfo
        '
        Me.AcceptButton = Me.DL_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(554, 328)
        Me.Controls.Add(Me.DL_Label)
        Me.Controls.Add(Me.Info)
        Me.Controls.Add(Me.Valid)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Version)
        Me.Controls.Add(Me.Msg)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "UpdateInfo"
        Me.ShowInTaskbar = false
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Informationen zum aktuellen Update"
        Me.TableLayoutPanel1.ResumeLayout(false)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents DL_Button As Button
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Msg As Label
    Friend WithEvents Version As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Valid As Label
    Friend WithEvents Info As TextBox
    Friend WithEvents DL_Label As Label
    Friend WithEvents Panel1 As Panel
End Class
