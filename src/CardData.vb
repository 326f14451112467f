'Daten der eingelegten Karte, die bei jeder Installation im Update-Protokoll festgehalten werden
Module CardData
    Private card As String

    Public Sub retrieveCardData(objDriveInfo As DriveInfo)
        card = objDriveInfo.Name & ";" & objDriveInfo.VolumeLabel & ";" & objDriveInfo.TotalSize
    End Sub

    Public Sub logUpdate(cardType As String)
        File.AppendAllText(My.Computer.FileSystem.SpecialDirectories.Temp & "\Valbetia_Update_Log.txt", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & ";" & cardType & ";" & card & vbCrLf)
    End Sub
End Module
