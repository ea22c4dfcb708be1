' *** Settings kept as lines of the form [ParameterName]=Value; compiled by the bridge and the updater

Module IniRoutines

    Public Function GetValueFromUpdateIni(ByVal ParameterName As String, _
    ByVal INIPathToRead As String) As String

        ' *** Returns the value of a Parameter Name within the Updater INI found in the Update Directory
        ' *** Limited to data given in INI Structure of 
        ' [ParameterName]=Value
        ' *** Example: [NumberOfUpdates]=6

        Dim Str_Value As String = ""
        If Dir(INIPathToRead) <> "" Then

            Dim sArry() As String
            Dim settings As New List(Of String)

            ' *** Read the *.ini file with the imaged settings into a List
            sArry = IO.File.ReadAllLines(INIPathToRead)
            settings.AddRange(sArry)
            Array.Clear(sArry, 0, sArry.Length)

            ' *** Iterate thru the Lines of the ini file
            For i As Integer = 0 To settings.Count - 1
                If InStr(settings(i), "[" & ParameterName & "]=") <> 0 Then
                    Str_Value = Mid(settings(i), Len(ParameterName) + 4)
                    Exit For
                End If
            Next
        End If
        GetValueFromUpdateIni = Str_Value
    End Function

    Public Sub WriteValueToIni(ByVal INIPathToWrite As String, ByVal ParameterName As String, ByVal Value As String)

        ' *** Sets [ParameterName]=Value: the first line holding the parameter is replaced,
        ' *** a missing parameter is appended and a missing file is created

        Dim settings As New List(Of String)
        If IO.File.Exists(INIPathToWrite) Then settings.AddRange(IO.File.ReadAllLines(INIPathToWrite))
        Dim i As Integer = settings.FindIndex(Function(line) InStr(line, "[" & ParameterName & "]=") <> 0)
        If i = -1 Then
            settings.Add("[" & ParameterName & "]=" & Value)
        Else
            settings(i) = "[" & ParameterName & "]=" & Value
        End If
        IO.File.WriteAllLines(INIPathToWrite, settings, System.Text.Encoding.Unicode)
    End Sub

End Module
