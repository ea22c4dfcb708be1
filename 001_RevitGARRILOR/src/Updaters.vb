' Each command class below is a Revit entry point that hands the real work to a command class in a
' separate DLL stored next to this one. On each run, most of the classes first ask
' FileRoutines.GetInquiry whether to continue. Each then builds a local DLL path from its own
' assembly location and gets a network source path from CommonRoutines.
' FileRoutines.GetFileUpdates refreshes the local copy from that source. The command then loads
' the local copy with reflection and calls its Execute method with the same arguments Revit passed
' in. The classes share no state, and in every class the update step comes before the load.
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Attributes

Imports Microsoft
Imports Microsoft.Win32

Imports System.IO
Imports System.Reflection

Imports System.Windows

<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateElecFixtureCktTagger
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        ' A GetInquiry result of 3 ends the command at once and reports success to Revit, so
        ' nothing is updated, loaded or invoked; any other value continues.
        Dim appr As Integer = FileRoutines.GetInquiry()
        If appr = 3 Then Return Result.Succeeded


        Dim fullClassName As String = "Revit.GARRILOR.ElecFixtureCktTagger"

        ' The target DLL is expected in the same folder as this bridge assembly: …\2018Bridge.dll
        ' becomes …\2018AddIns.dll. Replace is case-sensitive, so a location that does not contain
        ' exactly "2018Bridge.dll" is left unchanged and points at the bridge assembly itself.
        Dim UpdaterPath As String = GetType(UpdateElecFixtureCktTagger).Assembly.Location.Replace("2018Bridge.dll", "2018AddIns.dll")


        Dim SourcePath As String
        Dim NetInfo As New CommonRoutines
        ' The network location for the same DLL name is the update source; it is only passed on
        ' here, never checked.
        SourcePath = NetInfo.GetNetworkPathForDll("2018AddIns.dll")

        ' The local copy is refreshed before the assembly is loaded below, so whatever file sits
        ' at UpdaterPath afterwards is the code that runs.
        FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)


        Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
        ' CreateInstance finds the type by its namespace-qualified name and uses its public
        ' parameterless constructor; it returns Nothing for a name it cannot find, so this string
        ' must match the type in the DLL exactly.
        Dim ClassObject As Object = assembly.CreateInstance(fullClassName)

        ' The arguments are packed in the order of the IExternalCommand.Execute signature: command
        ' data, message, elements.
        Dim args(2) As Object
        args(0) = revit
        args(1) = message
        args(2) = elements
        ' InvokeMember with BindingFlags.InvokeMethod calls the public Execute method late-bound.
        ' Its boxed Result is narrowed to Integer here and converted back to Result on return, so
        ' the loaded command's outcome reaches Revit unchanged.
        Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod,
                                                                     Nothing, ClassObject, args)
        ' Because message is ByRef in Execute, reflection writes any value the loaded command
        ' assigns back into args(1), which is why it is copied out after the call.
        message = args(1)
        Return response

    End Function

End Class

''' <summary>
''' This class follows the same sequence as the one above, pointed at the HomeRunCreator type in
''' 2018AddIns.dll.
''' </summary>
<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateHomeRunCreator
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim appr As Integer = FileRoutines.GetInquiry()
        If appr = 3 Then Return Result.Succeeded
        Dim fullClassName As String = "Revit.GARRILOR.HomeRunCreator"
        ' this is a variable to the full path of the dll that the revit command is found in
        Dim UpdaterPath As String = GetType(UpdateHomeRunCreator).Assembly.Location.Replace("2018Bridge.dll", "2018AddIns.dll")


        Dim SourcePath As String
        Dim NetInfo As New CommonRoutines
        SourcePath = NetInfo.GetNetworkPathForDll("2018AddIns.dll")

        FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)

        Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
        Dim ClassObject As Object = assembly.CreateInstance(fullClassName)
        Dim args(2) As Object
        args(0) = revit
        args(1) = message
        args(2) = elements
        Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod,
                                                                     Nothing, ClassObject, args)
        message = args(1)
        Return response

    End Function

End Class

''' <summary>
''' This class follows the same sequence again, for the TrainingSurvey type.
''' </summary>
<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateTrainingSurvey
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim appr As Integer = FileRoutines.GetInquiry()
        If appr = 3 Then Return Result.Succeeded
        Dim fullClassName As String = "Revit.GARRILOR.TrainingSurvey"
        ' this is a variable to the full path of the dll that the revit command is found in
        Dim UpdaterPath As String = GetType(UpdateTrainingSurvey).Assembly.Location.Replace("2018Bridge.dll", "2018AddIns.dll")


        Dim SourcePath As String
        Dim NetInfo As New CommonRoutines
        SourcePath = NetInfo.GetNetworkPathForDll("2018AddIns.dll")

        FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)

        Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
        Dim ClassObject As Object = assembly.CreateInstance(fullClassName)
        Dim args(2) As Object
        args(0) = revit
        args(1) = message
        args(2) = elements
        Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod,
                                                                     Nothing, ClassObject, args)
        message = args(1)
        Return response

    End Function

End Class

<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateFamilyLoadForm
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim appr As Integer = FileRoutines.GetInquiry()
        If appr = 3 Then Return Result.Succeeded
        Dim fullClassName As String = "Revit.GARRILOR.FamilyLoadForm"

        ' this is a variable to the full path of the dll that the revit command is found in
        Dim UpdaterPath As String = GetType(UpdateFamilyLoadForm).Assembly.Location.Replace("2018Bridge.dll", "2018AddIns.dll")


        Dim SourcePath As String
        Dim NetInfo As New CommonRoutines
        SourcePath = NetInfo.GetNetworkPathForDll("2018AddIns.dll")

        ' Dir returns an empty string when no file exists at the path. In that case the user sees
        ' a message box, and the update, load and invocation are all skipped, so SourcePath goes
        ' unused. The function then reaches End Function without a Return and gives Revit the
        ' default Result value, 0, which is Result.Succeeded.
        If Dir(UpdaterPath) = "" Then
            MsgBox("This tool has not been completed yet and will be updated at a later time.")
        Else

            FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)

            Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
            Dim ClassObject As Object = assembly.CreateInstance(fullClassName)
            Dim args(2) As Object
            args(0) = revit
            args(1) = message
            args(2) = elements
            Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod, Nothing, ClassObject, args)
            message = args(1)
            Return response

        End If



    End Function

End Class

''' <summary>
''' This command needs three sibling DLLs instead of one, but only the first is loaded through
''' reflection.
''' </summary>
<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateAHUWizard
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        Dim appr As Integer = FileRoutines.GetInquiry()
        If appr = 3 Then Return Result.Succeeded
        Dim fullClassName As String = "Revit.GARRILOR.AHUWizard"
        ' this is a variable to the full path of the dll that the revit command is found in


        Dim UpdaterPath As String = GetType(UpdateAHUWizard).Assembly.Location.Replace("2018Bridge.dll", "2018AddIns.dll")
        ' The creator and form-graph DLLs are resolved the same way as the main one, by swapping
        ' the bridge file name in this assembly's location.
        Dim UpdaterCreatorPath As String = GetType(UpdateAHUWizard).Assembly.Location.Replace("2018Bridge.dll", "2018AHUCreator.dll")
        Dim UpdaterFormGraphPath As String = GetType(UpdateAHUWizard).Assembly.Location.Replace("2018Bridge.dll", "2018FormGraph.dll")

        Dim SourcePath As String
        Dim SourceCreatorPath As String
        Dim SourceFormGraphPath As String
        Dim NetInfo As New CommonRoutines
        SourcePath = NetInfo.GetNetworkPathForDll("2018AddIns.dll")
        SourceCreatorPath = NetInfo.GetNetworkPathForDll("2018AHUCreator.dll")
        SourceFormGraphPath = NetInfo.GetNetworkPathForDll("2018FormGraph.dll")

        ' Only the main DLL's presence is checked. The other two paths go to GetFileUpdates
        ' whether or not local copies exist. If the main DLL is missing, the function ends without
        ' a Return and yields the default Result value.
        If Dir(UpdaterPath) = "" Then
            MsgBox("Error loading.  Please Verify that the addin has been installed correctly.")
        Else


            ' All three files are refreshed before any code from the main assembly is loaded or
            ' run.
            FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)
            FileRoutines.GetFileUpdates(UpdaterCreatorPath, SourceCreatorPath)
            FileRoutines.GetFileUpdates(UpdaterFormGraphPath, SourceFormGraphPath)

            Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
            Dim ClassObject As Object = assembly.CreateInstance(fullClassName)
            Dim args(2) As Object
            args(0) = revit
            args(1) = message
            args(2) = elements
            Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod, Nothing, ClassObject, args)
            message = args(1)
            Return response

        End If


    End Function

End Class

<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class Updateparametermodifier
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        Dim appr As Integer = FileRoutines.GetInquiry()
        If appr = 3 Then Return Result.Succeeded
        ' Unlike the others, this command's class lives in 2018ParameterXfmr.dll, and
        ' 2018FormGraph.dll is refreshed alongside it.
        Dim fullClassName As String = "Revit.GARRILOR.parametermodifier"
        ' this is a variable to the full path of the dll that the revit command is found in
        Dim UpdaterPath As String = GetType(Updateparametermodifier).Assembly.Location.Replace("2018Bridge.dll", "2018ParameterXfmr.dll")
        Dim UpdaterDBPath As String = GetType(Updateparametermodifier).Assembly.Location.Replace("2018Bridge.dll", "2018FormGraph.dll")

        Dim SourcePath As String
        Dim SourceDBPath As String
        Dim NetInfo As New CommonRoutines
        SourcePath = NetInfo.GetNetworkPathForDll("2018ParameterXfmr.dll")
        SourceDBPath = NetInfo.GetNetworkPathForDll("2018FormGraph.dll")

        FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)
        FileRoutines.GetFileUpdates(UpdaterDBPath, SourceDBPath)


        Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
        Dim ClassObject As Object = assembly.CreateInstance(fullClassName)
        Dim args(2) As Object
        args(0) = revit
        ' The fixed string "RFProjects" replaces Revit's message, so the loaded command receives
        ' it in its ByRef message parameter. Whatever that command writes there is never copied
        ' back, and Revit's message keeps the value it came in with.
        args(1) = "RFProjects"
        args(2) = elements
        Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod,
                                                                     Nothing, ClassObject, args)
        ' The Integer is converted back to Result implicitly, exactly as in the other commands.
        Return response

    End Function
End Class

''' <summary>
''' Unlike the other commands, this one skips the GetInquiry check and proceeds on every run.
''' </summary>
<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class UpdateAshraeViewer
    Implements IExternalCommand

    Public Function Execute(ByVal revit As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        ' this is the class name of the class that we want to get from the dll
        Dim fullClassName As String = "ADNPlugin.Revit.RMEAshraeViewer.AshraeGraphicsCommand"
        'this is a variable to the full path of the dll that the revit command is found in                       
        Dim UpdaterPath As String = GetType(UpdateAshraeViewer).Assembly.Location.Replace("2018Bridge.dll", "ADNPlugin-RMEAshraeViewer.dll")


        Dim SourcePath As String
        Dim NetInfo As New CommonRoutines
        SourcePath = NetInfo.GetNetworkPathForDll("ADNPlugin-RMEAshraeViewer.dll")

        ' When no local copy exists yet, the network copy is copied in first, so the command can
        ' set itself up on first use. If the source cannot be copied, FileCopy raises an exception
        ' instead of continuing.
        If Not File.Exists(UpdaterPath) Then FileCopy(SourcePath, UpdaterPath)

        ' The update and invocation run only when a local copy is present. Otherwise the function
        ' ends without a Return and yields the default Result value.
        If File.Exists(UpdaterPath) Then
            FileRoutines.GetFileUpdates(UpdaterPath, SourcePath)

            Dim assembly As Assembly = Reflection.Assembly.LoadFrom(UpdaterPath)
            Dim ClassObject As Object = assembly.CreateInstance(fullClassName)

            Dim args(2) As Object
            args(0) = revit
            args(1) = message
            args(2) = elements
            Dim response As Integer = ClassObject.GetType().InvokeMember("Execute", BindingFlags.InvokeMethod, Nothing, ClassObject, args)
            ' As in the other commands, any message the loaded command sets comes back through the
            ' ByRef slot in args(1).
            message = args(1)
            Return response

        End If
    End Function
End Class
