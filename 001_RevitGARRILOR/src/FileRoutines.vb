Imports System.IO

Module FileRoutines

    Private Const VersionYear As Integer = 2018
    Private Const Yearnum As Integer = 18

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

        ' *** Copies the network library over the local one where the local one
        ' *** is missing, or older and not in use

        If Not File.Exists(NetworkDLLPath) Then Exit Sub
        If File.Exists(UpdaterPath) Then
            If File.GetLastWriteTime(UpdaterPath) >= File.GetLastWriteTime(NetworkDLLPath) Then Exit Sub
            If FileInUse(UpdaterPath) Then Exit Sub
        End If
        File.Copy(NetworkDLLPath, UpdaterPath, True)

    End Sub

End Module
