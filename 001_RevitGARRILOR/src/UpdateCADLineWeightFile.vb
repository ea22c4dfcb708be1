Imports System.Reflection
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateCADLineWeightFile
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        ' This is a simple way to eliminate nuisance messages on
        ' multiple updates to model during multiple Revit updates.
        Dim iChoice As Integer
        iChoice = GetInquiry()
        If iChoice = 3 Then
            ' 3 is a secret handshake that means this is an update ONLY
            Return 0
        End If

        Dim Classname, AddinPath As String
        Dim ClassFile As Assembly
        Dim theClass, Args As Object
        Dim thePath As String
        Dim CR As New CommonRoutines
        Classname = "Revit.GARRILOR.CADLineWeightFile"
        AddinPath = GetType(UpdateCADLineWeightFile).Assembly.Location.Replace("2018Bridge.dll", "2018AddIns.dll")
        thePath = CR.GetNetworkPathForDll("2018AddIns.dll")
        GetFileUpdates(AddinPath, thePath)
        ClassFile = Assembly.LoadFrom(AddinPath)
        theClass = ClassFile.CreateInstance(Classname)
        Args = New Object() {revit, message, elements}
        Execute = CInt(theClass.GetType.InvokeMember("Execute", BindingFlags.InvokeMethod, Nothing, theClass, Args))
        message = Args(1)

    End Function

End Class
