'Stand-in für Network.DownloadFile aus Monos Microsoft.VisualBasic, nur außerhalb von Windows einkompiliert:
'dort wirft der Fortschrittsdialog (showUI) eine NullReferenceException, und ein fehlender Zielordner wird
'nicht angelegt. Diese Fassung legt den Zielordner an und lädt ohne Dialog herunter.
Namespace My
    Partial Friend Class MyComputer
        Private ReadOnly monoNetwork As New MonoNetwork

        Public Shadows ReadOnly Property Network As MonoNetwork
            Get
                Return monoNetwork
            End Get
        End Property
    End Class

    Friend Class MonoNetwork
        Inherits Devices.Network

        Public Shadows Sub DownloadFile(address As String, destinationFileName As String, userName As String, password As String, showUI As Boolean, connectionTimeout As Integer, overwrite As Boolean)
            Directory.CreateDirectory(Path.GetDirectoryName(destinationFileName))
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite)
        End Sub
    End Class
End Namespace
