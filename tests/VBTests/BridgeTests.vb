' Exercises the bridge commands from end to end with xUnit: licence refusal, the update-only path
' of the parameter linker, copying a plug-in from the network folder that RFTools.ini names, the
' replacement rules of GetFileUpdates, and the Customize Toolbar dialog. The constructor gives
' each test a fresh folder under the user profile as its current directory and captures console
' output, which the tests search for the name of the class that ran. Dispose restores standard
' output.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Revit.GARRILOR

Public Class BridgeTests
    Implements IDisposable

    Private ReadOnly Output As New StringWriter
    Private ReadOnly BinFolder As String = Path.GetDirectoryName(GetType(UpdateElementTag).Assembly.Location)
    Private ReadOnly TestFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "BridgeTests")
    Private ReadOnly SettingsPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "RFTools Files", "RFSettings.ini")

    Public Sub New()
        ' Deleting the folder first keeps files left by an earlier run from affecting this one.
        If Directory.Exists(TestFolder) Then Directory.Delete(TestFolder, True)
        Directory.CreateDirectory(TestFolder)
        ' *** C:\Revit\Common\RFTools.ini lies under the current folder
        Environment.CurrentDirectory = TestFolder
        Console.SetOut(Output)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
    End Sub

    Private Shared Function Execute(ByVal command As IExternalCommand) As Result
        ' The "" literal goes to a ByRef parameter, so whatever message the command writes back is
        ' discarded.
        Return command.Execute(New ExternalCommandData, "", New ElementSet)
    End Function

    <Fact>
    Public Sub LicenceCheckedCommandShowsTheLicenceFormAndRunsNoTool()
        Dim Outcome As Result
        ' Each form shown is answered by clicking its AcceptButton; Seen holds the names of the
        ' forms that appeared.
        Dim Seen = ShowingForms(Sub(Shown) Shown.AcceptButton.PerformClick(), Sub() Outcome = Execute(New UpdateElementTag))
        Assert.Equal({"LicenseInfoForm"}, Seen)
        ' Mac2.Status answers 3, so the licence form appears and the tool never runs, yet the
        ' result is Succeeded because the command's Return 0 converts to Result.Succeeded.
        Assert.Equal(Result.Succeeded, Outcome)
        Assert.DoesNotContain("Revit.GARRILOR.ElementTag", Output.ToString)
    End Sub

    <Fact>
    Public Sub ParameterLinkerRunsAsUpdateOnlyAfterTheLicenceForm()
        Dim Seen = ShowingForms(Sub(Shown) Shown.AcceptButton.PerformClick(), Sub() Execute(New UpdatePLinker))
        Assert.Equal({"LicenseInfoForm"}, Seen)
        ' Unlike the other commands, this one still reaches PLinker after the licence form, in its
        ' UpdateOnly mode.
        Assert.Contains("Revit.GARRILOR.PLinker UpdateOnly", Output.ToString)
    End Sub

    <Fact>
    Public Sub ParameterSchedulerRunThroughIExternalCommandReachesTheLicenceCheck()
        Dim Seen = ShowingForms(Sub(Shown) Shown.AcceptButton.PerformClick(), Sub() Execute(New UpdateFamilyParamScheduler2))
        Assert.Equal({"LicenseInfoForm"}, Seen)
        Assert.DoesNotContain("FamilyParamScheduler2", Output.ToString)
    End Sub

    <Fact>
    Public Sub AshraeViewerIsCopiedFromTheNetworkFolderThatRFToolsIniNamesAndRun()
        ' GetNetworkPathForDll appends the DLL name to the folder without a separator, so the
        ' folder must end with one.
        Dim NetworkFolder = Path.Combine(TestFolder, "network") & Path.DirectorySeparatorChar
        Dim Plugin = Path.Combine(BinFolder, "ADNPlugin-RMEAshraeViewer.dll")
        Directory.CreateDirectory(NetworkFolder)
        File.Copy(Plugin, NetworkFolder & "ADNPlugin-RMEAshraeViewer.dll")
        ' Removing the local copy makes the test depend on its being copied back from the network
        ' folder, which the assertions check.
        File.Delete(Plugin)
        Directory.CreateDirectory("C:/Revit/Common")
        ' GetValueFromUpdateIni takes the value from character 21 + 4 = 25 of this line, just
        ' after "]=", and ReadAllLines drops the trailing line break.
        File.WriteAllText("C:/Revit/Common/RFTools.ini", "[2018AddinsNetworkPath]=" & NetworkFolder & vbCrLf)

        Assert.Equal(Result.Succeeded, Execute(New UpdateAshraeViewer))
        Assert.True(File.Exists(Plugin))
        Assert.Contains("ADNPlugin.Revit.RMEAshraeViewer.AshraeGraphicsCommand", Output.ToString)
    End Sub

    <Fact>
    Public Sub GetFileUpdatesReplacesAMissingOrOlderLibraryThatIsNotInUse()
        Dim Network = Path.Combine(TestFolder, "network.dll")
        Dim Missing = Path.Combine(TestFolder, "missing.dll"), Older = Path.Combine(TestFolder, "older.dll")
        Dim Newer = Path.Combine(TestFolder, "newer.dll"), InUse = Path.Combine(TestFolder, "inuse.dll")
        File.WriteAllText(Network, "network")
        For Each Local In {Older, Newer, InUse}
            File.WriteAllText(Local, "local")
            ' Newer is dated a day after the network file and the others a day before it; Missing
            ' has no local file at all.
            File.SetLastWriteTime(Local, Date.Now.AddDays(If(Local = Newer, 1, -1)))
        Next

        FileRoutines.GetFileUpdates(Missing, Network)
        FileRoutines.GetFileUpdates(Older, Network)
        FileRoutines.GetFileUpdates(Newer, Network)
        ' FileShare.None holds the file open exclusively so the copy cannot happen; the call must
        ' return without throwing and leave the local file as it was.
        Using New FileStream(InUse, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            FileRoutines.GetFileUpdates(InUse, Network)
        End Using

        Assert.Equal("network", File.ReadAllText(Missing))
        Assert.Equal("network", File.ReadAllText(Older))
        Assert.Equal("local", File.ReadAllText(Newer))
        Assert.Equal("local", File.ReadAllText(InUse))
    End Sub

    <Fact>
    Public Sub CustomizeToolbarWritesTheSwitchesOnOKAndNothingOnCancel()
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsPath))
        ' An unrelated key and one switch that is already set let the test see both that other
        ' lines are kept and that existing keys are replaced in place.
        File.WriteAllLines(SettingsPath, {"[ToolBarName]=Office Tools", "[ShowButton_FreeMove]=False"})

        ShowingForms(Sub(Shown) Shown.CancelButton.PerformClick(), Sub() Execute(New ConfigureToolbar))
        ' Cancel writes nothing, so the file is unchanged line for line.
        Assert.Equal({"[ToolBarName]=Office Tools", "[ShowButton_FreeMove]=False"}, File.ReadAllLines(SettingsPath))

        ShowingForms(Sub(Shown)
                         ' Find searches nested controls because the boxes sit inside the
                         ' FlowLayoutPanel, not directly on the form.
                         CType(Shown.Controls.Find("ShowButton_DraftXL", True)(0), CheckBox).Checked = False
                         CType(Shown.Controls.Find("ShowButton_FreeMove", True)(0), CheckBox).Checked = True
                         Shown.AcceptButton.PerformClick()
                     End Sub, Sub() Execute(New ConfigureToolbar))
        Dim Lines = File.ReadAllLines(SettingsPath)
        Assert.Equal("[ToolBarName]=Office Tools", Lines(0))
        Assert.Equal({"[ShowButton_DraftXL]=False"}, Lines.Where(Function(Line) Line.EndsWith("]=False")))
        ' Seventeen switches, all ticked except DraftXL, give 16 True lines; FreeMove was
        ' rewritten where it stood instead of being appended.
        Assert.Equal(16, Lines.Count(Function(Line) Line.StartsWith("[ShowButton_") AndAlso Line.EndsWith("]=True")))
    End Sub

End Class
