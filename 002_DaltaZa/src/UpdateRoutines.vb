Module UpdateRoutines

    Public Sub CreateNewUpdateIni()

        ' *** Records every library at version 1.0.0 in Updates2018.ini, the versions
        ' *** that the updater assumes right after creating it

        Dim UpdateIniPath As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RFTools Files\Updates\Updates2018.ini"
        For Each Library As String In {"2018ParameterXfmr", "2018AddIns", "2018Bridge", "2018FormGraph", "2018Ribbon"}
            WriteValueToIni(UpdateIniPath, Library, "1.0.0")
        Next
    End Sub

End Module
