' Lets the user choose which ribbon tools are shown, through a modal form that is also a Revit
' command. The constructor builds one check box per tool, named after its ShowButton_ key in
' RFSettings.ini and ticked unless that key reads false. Execute only shows the dialog. OK runs
' SaveSwitches before the dialog closes and writes every box back, while Cancel closes without
' writing anything.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

' *** Customize Toolbar: shows or hides the ribbon's tools and buttons from Revit's next start on,
' *** through the ShowButton_ switches that the ribbon reads from RFSettings.ini
<Transaction(TransactionMode.ReadOnly), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
Public Class ConfigureToolbar
    Inherits Form
    Implements IExternalCommand

    ''' <summary>
    ''' Points to the same file as WebFileDownloader.SettingsPath; the trailing backslash lets file
    ''' names be appended directly.
    ''' </summary>
    Private ReadOnly SettingsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\RFTools Files\"
    Private ReadOnly Switches As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 330, .FlowDirection = FlowDirection.TopDown}

    Public Sub New()
        Text = "Customize Toolbar"
        ClientSize = New Size(260, 380)
        StartPosition = FormStartPosition.CenterScreen
        For Each ButtonName As String In {"ParameterTransformer", "3DSections", "ParameterScheduler", "ProjectSetup", "ParameterLinker",
                                          "DraftXL", "ElementTag", "ProjectFolder", "ExportRVTNWC", "RayCastTools", "ZoomSelection",
                                          "OpenCADLink", "Circuiting", "FreeMove", "SpaceAndZoneTools", "GetUpdates", "Licensing"}
            ' The box's Name is the ini key itself, so SaveSwitches needs no mapping. A missing
            ' file or key reads as "", which leaves the tool shown; "False" or "FALSE" unticks it.
            Switches.Controls.Add(New CheckBox With {.Name = "ShowButton_" & ButtonName, .Text = ButtonName, .AutoSize = True,
                .Checked = GetValueFromUpdateIni("ShowButton_" & ButtonName, SettingsFolder & "RFSettings.ini").ToLower <> "false"})
        Next
        Dim OKButton As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(90, 345)}
        Dim CancelButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(175, 345)}
        AddHandler OKButton.Click, AddressOf SaveSwitches
        Controls.AddRange({Switches, OKButton, CancelButton})
        AcceptButton = OKButton
        ' Me. is needed because the local CancelButton hides the form's property of the same name.
        Me.CancelButton = CancelButton
    End Sub

    Public Function Execute(ByVal revit As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ShowDialog()
        Return Result.Succeeded
    End Function

    Private Sub SaveSwitches(sender As Object, e As EventArgs)
        IO.Directory.CreateDirectory(SettingsFolder)
        ' Each call rereads and rewrites the whole file, so other keys such as [ProxyAddress]
        ' survive; keys already present are replaced in place and missing ones are appended.
        For Each Switch As CheckBox In Switches.Controls
            WriteValueToIni(SettingsFolder & "RFSettings.ini", Switch.Name, Switch.Checked.ToString)
        Next
    End Sub

End Class
