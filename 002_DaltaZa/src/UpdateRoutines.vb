Module UpdateRoutines

    Public Sub CreateNewUpdateIni()

        ' *** Records every library at version 1.0.0 in Updates2018.ini, the versions
        ' *** that the updater assumes right after creating it

        Dim UpdateIniPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RFTools Files\Updates\Updates2018.ini"
        For Each Library As String In {"2018ParameterXfmr", "2018AddIns", "2018Bridge", "2018FormGraph", "2018Ribbon"}
            WriteValueToIni(UpdateIniPath, Library, "1.0.0")
        Next
    End Sub

    Public Function IsLaterVersion(ByVal NewVersion As String, ByVal OldVersion As String) As Boolean

        ' *** Compares the versions part by part as numbers, so that 2.0.0.10 is later than 2.0.0.9;
        ' *** where either is no version, they are compared as text

        Dim NewParts As Version = Nothing
        Dim OldParts As Version = Nothing
        If Version.TryParse(NewVersion, NewParts) AndAlso Version.TryParse(OldVersion, OldParts) Then Return NewParts > OldParts
        Return NewVersion > OldVersion
    End Function

End Module
