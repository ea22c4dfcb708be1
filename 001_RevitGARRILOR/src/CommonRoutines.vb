Public Class CommonRoutines

    ' *** The copy of the office's RFTools.ini that the ribbon keeps
    Private Const RFToolsIniPath As String = "C:\Revit\Common\RFTools.ini"

    Public Function GetNetworkPathForDll(ByVal DllName As String) As String

        ' *** Returns the office network path of a 2018 add-in library,
        ' *** or "" where RFTools.ini or its [2018AddinsNetworkPath] is missing

        Dim NetworkFolder As String = GetValueFromUpdateIni("2018AddinsNetworkPath", RFToolsIniPath)
        If NetworkFolder = "" Then Return ""
        Return NetworkFolder & DllName
    End Function

End Class
