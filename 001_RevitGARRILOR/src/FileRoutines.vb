Imports System.IO

Module FileRoutines

    Private Const VersionYear As Integer = 2018
    Private Const Yearnum As Integer = 18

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
    Public Function FileInUse(ByVal sFile As String) As Boolean

        ' *** If the file can be opened exclusively
        ' *** then it is not in use (return False)

        If System.IO.File.Exists(sFile) Then
            Try
                Dim ff As Short = FreeFile()
                FileOpen(ff, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(ff)
            Catch
                Return True
            End Try
        End If
    End Function

    Function GetInquiry() As Integer

        Dim appr As Integer = Mac2.Status(CStr(Yearnum), False)
        If appr = 3 Then
            Dim Lic As New LicenseInfoForm
            Lic.ShowDialog()
        End If
        Return appr

    End Function


    Sub GetFileUpdates(ByVal UpdaterPath As String, ByVal NetworkDLLPath As String)

    End Sub

End Module
