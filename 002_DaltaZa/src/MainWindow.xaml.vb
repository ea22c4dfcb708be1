' Runs an updater window for a set of add-in DLLs, with a 3D model spinning in the viewport. A
' background worker compares the installed component versions in a local INI file with versions
' read from a downloaded INI. It downloads each newer DLL into the Updates folder under Documents,
' copies it into the install folder and records the new version. The worker and the
' WebFileDownloader event handlers write shared fields and queue UpdateUI on the window's
' dispatcher, the only code that sets the progress bar, labels and buttons. When a write is
' denied, the worker sets UseUpdateFolder and jumps back to TestUpdates to install into an
' alternate folder under Documents instead.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Imaging
#Region "Imports"
Imports System.Windows.Media.Media3D
Imports System.Windows.Threading
#End Region

Partial Public Class MainWindow
    ''' <summary>
    ''' A new instance is created for the version-file download and again for the DLL downloads;
    ''' WithEvents moves the Handles methods below to whichever instance is current, and Cancel acts
    ''' on that one.
    ''' </summary>
    Private WithEvents MyFileDownload As WebFileDownloader

#Region "Versions"
    ''' <summary>
    ''' Year suffix used to build folder paths, INI keys and DLL names; with 2018 the ribbon DLL is
    ''' 2018Ribbon.dll and its INI key is 2018Ribbon.
    ''' </summary>
    Const VersionYear As String = "2018"
#End Region
#Region "File Paths"
    Dim UserAppDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) 'For per-User installations
    Dim AppDataPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) 'For per-Computer installations
    ''' <summary>
    ''' Folder holding the per-user add-in manifest; whether that manifest exists decides in DoWork
    ''' which of the two Contents folders below receives the DLLs.
    ''' </summary>
    Dim PerUserAddinFolder As String = UserAppDataPath & "\Autodesk\Revit\Addins\" & VersionYear & "\"
    Dim PerUserInstallFolder As String = UserAppDataPath & "\Autodesk\Revit\Addins\" & VersionYear & "\ZenvarexToolsForRevit" & VersionYear & ".bundle\Contents\"
    Dim PerComputerInstallFolder As String = AppDataPath & "\Autodesk\ApplicationPlugins\ZenvarexToolsForRevit" & VersionYear & ".bundle\Contents\"
#End Region

    ''' <summary>
    ''' The fields below are written by DoWork and the download handlers and read by UpdateUI on the
    ''' UI thread; each writer queues UpdateUI after changing them. CurrentVersion_ fields hold
    ''' installed versions from the local INI, WebVersion_ fields the versions from the downloaded
    ''' INI.
    ''' </summary>
    Public WithEvents BackgroundWorker As BackgroundWorker
    Dim ProgMax As Integer
    Dim ProgCurrent As Integer
    Dim LabelMessage As String
    Dim ProgressMessage As String
    ''' <summary>
    ''' True disables Cancel; set while comparing versions, after a cancel and when nothing needs
    ''' updating, and cleared before each DLL download.
    ''' </summary>
    Dim CancelDisable As Boolean
    Dim UpdateCancelled As Boolean
    ''' <summary>
    ''' Enables the force-update button; set only when every component is already up to date.
    ''' </summary>
    Dim ShowForceUpdate As Boolean
    ''' <summary>
    ''' When true every component is queued regardless of version; set by a "force" switch or the
    ''' force-update button.
    ''' </summary>
    Dim PerformForceUpdate As Boolean
    Dim CurrentVersion_ParameterXfmr As String
    Dim CurrentVersion_AddIns As String
    Dim CurrentVersion_Bridge As String
    Dim CurrentVersion_FormGraph As String
    Dim CurrentVersion_Ribbon As String
    Dim WebVersion_ParameterXfmr As String
    Dim WebVersion_AddIns As String
    Dim WebVersion_Bridge As String
    Dim WebVersion_FormGraph As String
    Dim WebVersion_Ribbon As String
    ''' <summary>
    ''' Suppresses every message box in this window and makes DoWork close the window when it ends.
    ''' </summary>
    Dim QuietInstall As Boolean
    ''' <summary>
    ''' Lets UpdateUI show the final message and close once, even when it is queued more than once
    ''' with a final label.
    ''' </summary>
    Dim UpdateReported As Boolean

#Region "delegates"
    ''' <summary>
    ''' Both are passed to Dispatcher.BeginInvoke so the worker thread can queue UpdateUI and
    ''' CloseUI onto the window's UI thread without waiting for them.
    ''' </summary>
    Private Delegate Sub UpdateUIDelegate()
    Private Delegate Sub CloseUIDelegate()
#End Region
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        RotateStory()
        ' Add any initialization after the InitializeComponent() call.
        Dim args As String() = Environment.GetCommandLineArgs()
        QuietInstall = False
        PerformForceUpdate = False
        ' The arguments include the executable path itself; matching is a case-insensitive
        ' substring test, so -quiet or /Quiet both set the flag.
        For Each arg As String In args
            If arg.ToLower.Contains("quiet") Then
                QuietInstall = True
                Me.Hide()
            End If
            If arg.ToLower.Contains("force") Then
                PerformForceUpdate = True
            End If
        Next
        ' The worker is started from the constructor, so the update begins as soon as the window
        ' is created; cancellation goes through the downloader, not the worker.
        BackgroundWorker = New BackgroundWorker
        BackgroundWorker.RunWorkerAsync()
    End Sub


    ''' <summary>
    ''' Spins each direct child of MainViewport3D whose runtime type is exactly ModelVisual3D about
    ''' the Y axis; the Is test skips subclasses. Every match gets a transform around the same named
    ''' myAngleRotation, so they all turn together. The animation runs from Angle+360 down to Angle,
    ''' one full turn every 10 seconds, forever; with Angle 30 it goes from 390 to 30 and repeats.
    ''' </summary>
    Private Sub RotateStory()

        Dim myAngleRotation = Me.myAngleRotation

        For Each myModelVisual3D In Me.MainViewport3D.Children

            If myModelVisual3D.GetType Is GetType(ModelVisual3D) Then

                myAngleRotation.Axis = New Vector3D(0, 1, 0)

                Dim myRotateTransform3D = New RotateTransform3D
                myRotateTransform3D.Rotation = myAngleRotation
                myModelVisual3D.Transform = myRotateTransform3D
                Dim myDoubleAnimation = New DoubleAnimation()
                myDoubleAnimation.From = myAngleRotation.Angle + 360
                myDoubleAnimation.To = myAngleRotation.Angle
                myDoubleAnimation.AutoReverse = False
                myDoubleAnimation.RepeatBehavior = RepeatBehavior.Forever
                myDoubleAnimation.Duration = New Duration(TimeSpan.FromSeconds(10))

                Dim myStoryboard = New Storyboard
                myStoryboard.Children.Add(myDoubleAnimation)
                ' Begin(Me) resolves this target name in the window's name scope, so the XAML must
                ' register a rotation named myAngleRotation for the animation to start.
                Storyboard.SetTargetName(myDoubleAnimation, "myAngleRotation")
                Storyboard.SetTargetProperty(myDoubleAnimation, New PropertyPath(AxisAngleRotation3D.AngleProperty))

                myStoryboard.Begin(Me)

            End If
        Next

    End Sub

    Private Sub MyFileDownload_FileDownloadSizeObtained(ByVal iFileSize As Long) Handles MyFileDownload.FileDownloadSizeObtained
        ' Sets the bar maximum to the file size in bytes; Convert.ToInt32 throws OverflowException
        ' for sizes above Int32.MaxValue.
        ProgMax = Convert.ToInt32(iFileSize)
        ProgCurrent = 0

        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub
    ''' <summary>
    ''' Raised when a download finishes: the label switches to the comparing message and Cancel is
    ''' disabled. During DLL downloads, DoWork sets the next "Downloading file" label before each
    ''' file.
    ''' </summary>
    Private Sub MyFileDownload_FileDownloadComplete() Handles MyFileDownload.FileDownloadComplete
        ProgCurrent = 0
        LabelMessage = "Comparing Version Information"
        ProgressMessage = ""
        CancelDisable = True

        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub
    ''' <summary>
    ''' Only reports the error; DoWork learns of a failed DLL download from the return value of
    ''' DownloadFileWithProgress.
    ''' </summary>
    Private Sub MyFileDownload_FileDownloadFailed(ex As System.Exception) Handles MyFileDownload.FileDownloadFailed
        If QuietInstall = False Then
            MsgBox("An error has occured during download: " + ex.Message)
        End If

    End Sub
    ''' <summary>
    ''' Example: with ProgMax 2,000,000 and 500,000 bytes received, the text joins both sizes as
    ''' formatted by FormatFileSize, and the bar sits at one quarter.
    ''' </summary>
    Private Sub MyFileDownload_AmountDownloadedChanged(ByVal iNewProgress As Long) Handles MyFileDownload.AmountDownloadedChanged
        ProgressMessage = WebFileDownloader.FormatFileSize(iNewProgress) & " of " & _
                          WebFileDownloader.FormatFileSize(ProgMax) & " downloaded"
        ProgCurrent = Convert.ToInt32(iNewProgress)

        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub
    ''' <summary>
    ''' Raised after Cancel stops a download; UpdateCancelled makes DoWork skip the remaining files
    ''' and leave before installing anything, so no INI version changes.
    ''' </summary>
    Private Sub MyFileDownload_FileDownloadStopped() Handles MyFileDownload.FileDownloadStopped
        UpdateCancelled = True
        CancelDisable = True
        LabelMessage = "Update Cancelled"
        ProgCurrent = 0

        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
    End Sub
    Private Sub BackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) _
           Handles BackgroundWorker.DoWork

        ' Reset on each run because the force-update button runs this method again in the same
        ' window.
        UpdateCancelled = False
        ShowForceUpdate = False
        ProgCurrent = 0
        ProgMax = 100
        ProgressMessage = "Waiting..."

        Dim MyDocsPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        Dim UpdateFolder As String = MyDocsPath & "\RFTools Files\Updates\"

        My.Computer.FileSystem.CreateDirectory(UpdateFolder)
        ' The local INI of installed versions lives in the Updates folder under Documents; for
        ' 2018 it is Updates2018.ini, with keys such as 2018Bridge.
        Dim WebUpdateCurrentVersionPath As String = UpdateFolder & "Updates" & VersionYear & ".ini"

        If File.Exists(WebUpdateCurrentVersionPath) Then
            CurrentVersion_ParameterXfmr = GetValueFromUpdateIni(VersionYear & "ParameterXfmr", WebUpdateCurrentVersionPath)
            CurrentVersion_AddIns = GetValueFromUpdateIni(VersionYear & "AddIns", WebUpdateCurrentVersionPath)
            CurrentVersion_Bridge = GetValueFromUpdateIni(VersionYear & "Bridge", WebUpdateCurrentVersionPath)
            CurrentVersion_FormGraph = GetValueFromUpdateIni(VersionYear & "FormGraph", WebUpdateCurrentVersionPath)
            CurrentVersion_Ribbon = GetValueFromUpdateIni(VersionYear & "Ribbon", WebUpdateCurrentVersionPath)
        Else
            ' On a first run a new INI is created and every component is treated as 1.0.0, the
            ' same value used when no web INI is available.
            CreateNewUpdateIni()

            CurrentVersion_ParameterXfmr = "1.0.0"
            CurrentVersion_AddIns = "1.0.0"
            CurrentVersion_Bridge = "1.0.0"
            CurrentVersion_FormGraph = "1.0.0"
            CurrentVersion_Ribbon = "1.0.0"
        End If

        'Get Web Versions
        Dim WebUpdateVersionPath As String = UpdateFolder & "WebUpdates" & VersionYear & ".ini"
        ' A failed connection is reported and the run continues; the File.Exists check below then
        ' decides which web versions are used.
        Try
            MyFileDownload = New WebFileDownloader()
            MyFileDownload.DownloadFile("https://www.toolvendor.example/updates/WebUpdates" & VersionYear & ".ini", WebUpdateVersionPath)
        Catch ex As Exception
            If QuietInstall = False Then
                MsgBox("Error retrieving updates: " & ex.Message, , "Unable To Connect To Web Updates")
            End If
        End Try

        If File.Exists(WebUpdateVersionPath) Then
            WebVersion_ParameterXfmr = GetValueFromUpdateIni(VersionYear & "ParameterXfmr", WebUpdateVersionPath)
            WebVersion_AddIns = GetValueFromUpdateIni(VersionYear & "AddIns", WebUpdateVersionPath)
            WebVersion_Bridge = GetValueFromUpdateIni(VersionYear & "Bridge", WebUpdateVersionPath)
            WebVersion_FormGraph = GetValueFromUpdateIni(VersionYear & "FormGraph", WebUpdateVersionPath)
            WebVersion_Ribbon = GetValueFromUpdateIni(VersionYear & "Ribbon", WebUpdateVersionPath)
        Else
            ' With no web INI every web version is 1.0.0, so a component is queued only if
            ' IsLaterVersion ranks 1.0.0 above its installed value, or when forced.
            WebVersion_ParameterXfmr = "1.0.0"
            WebVersion_AddIns = "1.0.0"
            WebVersion_Bridge = "1.0.0"
            WebVersion_FormGraph = "1.0.0"
            WebVersion_Ribbon = "1.0.0"
        End If

        'Install Updates
        Dim UseUpdateFolder As Boolean = False
' Re-entry point: any later step that finds a write denied sets UseUpdateFolder and jumps here to
' rebuild the list, with the first four DLLs always queued. The ribbon DLL is queued only by
' version or force, never by UseUpdateFolder.
TestUpdates:
        Dim UpdatesToPerform() As String
        ' Shrinks the array back to one slot on re-entry, so the previous pass's items are
        ' overwritten from index 0; the slot stays unused only when nothing is queued, which exits
        ' below.
        ReDim Preserve UpdatesToPerform(0)
        Dim cUpdates As Integer = 0
        ' Example: with only AddIns and Ribbon newer and no force, UpdatesToPerform becomes
        ' {2018AddIns.dll, 2018Ribbon.dll} and cUpdates is 2.
        If IsLaterVersion(WebVersion_ParameterXfmr, CurrentVersion_ParameterXfmr) Or _
            PerformForceUpdate = True Or _
            UseUpdateFolder Then
            ReDim Preserve UpdatesToPerform(cUpdates)
            UpdatesToPerform(cUpdates) = VersionYear & "ParameterXfmr.dll"
            cUpdates = cUpdates + 1
        End If
        If IsLaterVersion(WebVersion_AddIns, CurrentVersion_AddIns) Or _
            PerformForceUpdate = True Or _
            UseUpdateFolder Then
            ReDim Preserve UpdatesToPerform(cUpdates)
            UpdatesToPerform(cUpdates) = VersionYear & "AddIns.dll"
            cUpdates = cUpdates + 1
        End If
        If IsLaterVersion(WebVersion_Bridge, CurrentVersion_Bridge) Or _
        PerformForceUpdate = True Or _
        UseUpdateFolder Then
            ReDim Preserve UpdatesToPerform(cUpdates)
            UpdatesToPerform(cUpdates) = VersionYear & "Bridge.dll"
            cUpdates = cUpdates + 1
        End If
        If IsLaterVersion(WebVersion_FormGraph, CurrentVersion_FormGraph) Or _
            PerformForceUpdate = True Or _
            UseUpdateFolder Then
            ReDim Preserve UpdatesToPerform(cUpdates)
            UpdatesToPerform(cUpdates) = VersionYear & "FormGraph.dll"
            cUpdates = cUpdates + 1
        End If
        If IsLaterVersion(WebVersion_Ribbon, CurrentVersion_Ribbon) Or PerformForceUpdate = True Then
            ReDim Preserve UpdatesToPerform(cUpdates)
            UpdatesToPerform(cUpdates) = VersionYear & "Ribbon.dll"
            cUpdates = cUpdates + 1
        End If

        Dim ErrorOccurred As Boolean = False
        ' Nothing to do: show the installed versions, enable the force button and skip
        ' downloading. This label is not a final one, so UpdateUI keeps the window open unless the
        ' run is quiet.
        If cUpdates = 0 Then
            LabelMessage = "All Files Are Up To Date"
            ProgressMessage = "File versions: " & CurrentVersion_ParameterXfmr & ", " & CurrentVersion_AddIns & ", " & CurrentVersion_Bridge & ", " & CurrentVersion_FormGraph & ", " & CurrentVersion_Ribbon
            CancelDisable = True
            ShowForceUpdate = True
            Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
            GoTo AllDone
        End If

        Try
            Dim InstallFolder As String
            ' A manifest in the per-user add-in folder marks a per-user install; otherwise the
            ' per-computer bundle is the target.
            If File.Exists(PerUserAddinFolder & "ZenvarexToolsForRevit" & VersionYear & ".addin") Then
                InstallFolder = PerUserInstallFolder
            Else
                InstallFolder = PerComputerInstallFolder
            End If

            If UseUpdateFolder = False Then

                ' A Bridge DLL already in either alternate library folder means the alternate
                ' route was used before, so it is taken again at once.
                If File.Exists(MyDocsPath & "\RFTools Files\Updates\2018UpdatedLibraries\2018Bridge.dll") Or _
                File.Exists("C:\RFTools\2018UpdatedLibraries\2018Bridge.dll") Then

                    UseUpdateFolder = True
                    GoTo TestUpdates
                End If

                ' Each probe opens a downloaded copy for exclusive read/write and closes it. An
                ' exception whose message contains "is denied." switches to the alternate route;
                ' any other exception is ignored.
                Try
                    'Check if file write-able
                    Dim fnum As Int16
                    fnum = FreeFile()
                    FileOpen(fnum, UpdateFolder & "2018ParameterXfmr.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(fnum)

                Catch ex As Exception
                    If ex.Message.ToLower.Contains("is denied.") Then
                        UseUpdateFolder = True
                        GoTo TestUpdates
                    End If
                End Try
                Try
                    'Check if file write-able
                    Dim fnum As Int16
                    fnum = FreeFile()
                    FileOpen(fnum, UpdateFolder & "2018AddIns.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(fnum)

                Catch ex As Exception
                    If ex.Message.ToLower.Contains("is denied.") Then
                        UseUpdateFolder = True
                        GoTo TestUpdates
                    End If
                End Try
                Try
                    'Check if file write-able
                    Dim fnum As Int16
                    fnum = FreeFile()
                    FileOpen(fnum, UpdateFolder & "2018Bridge.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(fnum)

                Catch ex As Exception
                    If ex.Message.ToLower.Contains("is denied.") Then
                        UseUpdateFolder = True
                        GoTo TestUpdates
                    End If
                End Try
                Try
                    'Check if file write-able
                    Dim fnum As Int16
                    fnum = FreeFile()
                    FileOpen(fnum, UpdateFolder & "2018FormGraph.dll", OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                    FileClose(fnum)

                Catch ex As Exception
                    If ex.Message.ToLower.Contains("is denied.") Then
                        UseUpdateFolder = True
                        GoTo TestUpdates
                    End If
                End Try
            End If

            ' A fresh downloader for the DLLs; from here the Cancel button stops this one.
            MyFileDownload = New WebFileDownloader()
            Dim fileNames As New List(Of String)

            Dim cCheck As Integer = 1

            ' Downloads each queued DLL into the Updates folder under the same name. Only
            ' successful files enter fileNames; a failure just sets ErrorOccurred. The cancel flag
            ' is checked before each file, not during one.
            For Each sUpdate As String In UpdatesToPerform
                If UpdateCancelled = True Then Exit For
                CancelDisable = False
                LabelMessage = "Downloading file " & cCheck & " of " & UpdatesToPerform.Length

                Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))

                If MyFileDownload.DownloadFileWithProgress("https://www.toolvendor.example/updates/" & _
                                                           sUpdate, _
                                                           UpdateFolder & sUpdate) = True Then
                    fileNames.Add(sUpdate)
                Else
                    ErrorOccurred = True
                End If
                cCheck = cCheck + 1
            Next

            ' A cancelled run leaves here without installing, touching the INI or posting a final
            ' label, so the window stays open showing Update Cancelled.
            If UpdateCancelled = True Then Exit Sub

            ' Errors creating folders are swallowed; a missing target later shows up as the
            ' install-folder message or as a copy failure.
            Try
                'Ensure Folder exists
                My.Computer.FileSystem.CreateDirectory(InstallFolder)

                If UseUpdateFolder = True Then
                    My.Computer.FileSystem.CreateDirectory(MyDocsPath & "\RFTools Files\Updates\2018UpdatedLibraries\")
                End If
            Catch ex As Exception
            End Try

            Dim ciTotal As Integer = 1
            For Each sFile As String In fileNames
TryAgain:
                ' The total shown is the queued count, so when a download failed the counter stops
                ' short of it.
                LabelMessage = "Updating File " & ciTotal & " of " & UpdatesToPerform.Length
                Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
                Dim NewInstallPath As String = InstallFolder & sFile

                Dim UpdatedLibraryPath As String = MyDocsPath & "\RFTools Files\Updates\2018UpdatedLibraries\" & sFile
                ' Except for the ribbon, a DLL goes to the alternate library folder in alternate
                ' mode or when a copy already exists there; the ribbon always goes to the install
                ' folder.
                If (UseUpdateFolder Or File.Exists(UpdatedLibraryPath)) AndAlso Not sFile.Contains("2018Ribbon") Then
                    NewInstallPath = MyDocsPath & "\RFTools Files\Updates\2018UpdatedLibraries\" & sFile
                End If

                Dim AccessError As Boolean = False 'Only assign when error (catchs minor error)

                ' Outside alternate mode the target must already exist; otherwise the file counts
                ' as an error through NoInstallFolder.
                If File.Exists(NewInstallPath) = True Or UseUpdateFolder = True Then

                    'Check if install file write-able
                    Try
                        Dim fnum As Int16
                        fnum = FreeFile()
                        FileOpen(fnum, NewInstallPath, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                        FileClose(fnum)

                    Catch ex As Exception
                        ' Denied access outside alternate mode restarts from TestUpdates in
                        ' alternate mode. A denied ribbon, or any denied file once already in
                        ' alternate mode, falls through to the copy attempt. Any other open
                        ' failure, such as a sharing lock held by another process, sets
                        ' AccessError.
                        If ex.Message.ToLower.Contains("is denied.") Then
                            If UseUpdateFolder = False And Not sFile.Contains("2018Ribbon") Then
                                UseUpdateFolder = True
                                GoTo TestUpdates
                            End If
                        Else
                            AccessError = True
                        End If
                    End Try

                    ' Repeats the open test from TryAgain every three seconds until the file can
                    ' be opened, with no limit on the number of retries.
                    If AccessError = True Then
                        LabelMessage = "Waiting for user to close Revit before continuing..."
                        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
                        System.Threading.Thread.Sleep(3000)
                        GoTo TryAgain
                    End If
                Else
                    GoTo NoInstallFolder
                End If

                Try
                    ' Overwrites the target with the downloaded copy. Only on success is that
                    ' component's INI key set to its web version, so a component whose copy fails
                    ' keeps its old version and is queued again on the next run.
                    File.Copy(UpdateFolder & sFile, NewInstallPath, True)
                    'Update INI file to latest version if successfully installed, so that ribbon interface will be successfully updated next time:
                    If sFile.Contains(VersionYear & "ParameterXfmr") Then
                        WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "ParameterXfmr", WebVersion_ParameterXfmr)
                    ElseIf sFile.Contains(VersionYear & "AddIns") Then
                        WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "AddIns", WebVersion_AddIns)
                    ElseIf sFile.Contains(VersionYear & "Bridge") Then
                        WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "Bridge", WebVersion_Bridge)
                    ElseIf sFile.Contains(VersionYear & "FormGraph") Then
                        WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "FormGraph", WebVersion_FormGraph)
                    ElseIf sFile.Contains(VersionYear & "Ribbon") Then
                        WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "Ribbon", WebVersion_Ribbon)
                    End If
                Catch ex As Exception
                    ' The first copy failure of any file switches to alternate mode and restarts
                    ' from TestUpdates, which re-queues and re-copies the first four DLLs, even
                    ' those already copied.
                    If UseUpdateFolder = False Then
                        UseUpdateFolder = True
                        If QuietInstall = False Then
                            MsgBox("Failed to update using the default method.  This could be caused by lack of admin privileges.  The updater will now attempt the update using an alternate method.", , "Update Alternate Method")
                        End If
                        GoTo TestUpdates
                    Else
                        ' In alternate mode a ribbon failure gets its own handling only when no
                        ' earlier error occurred; every other failure is reported and marked as an
                        ' error.
                        If sFile.Contains(VersionYear & "Ribbon") Then 'Ignore error in updating ribbon 
                            If ErrorOccurred = False Then
                                If QuietInstall = False Then
                                    MsgBox("Tools have been updated, but the ribbon interface has not.  You may need administrator privileges to update this file." & vbCrLf & vbCrLf & _
                                       "You will not be asked to update this file until the next updated version." & vbCrLf & vbCrLf & _
                                       "THIS UPDATER WILL NOW RETRY THE FILE UPDATE AS ADMINISTRATOR." & vbCrLf & vbCrLf & _
                                       "You may also try re-installing the latest version of the application from www.toolvendor.example" & vbCrLf & vbCrLf & _
                                       ex.Message)
                                    ' Unless this is already a forced run, the ribbon version is
                                    ' recorded and the updater starts itself again through the
                                    ' runas verb with -force, which the new process reads as
                                    ' PerformForceUpdate. Setting QuietInstall then makes this
                                    ' instance close silently at the end.
                                    If PerformForceUpdate = False Then
                                        WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "Ribbon", WebVersion_Ribbon)
                                        Dim path As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe"
                                        Dim psInfo As New System.Diagnostics.ProcessStartInfo()
                                        psInfo.Verb = "runas" 'Helps run application as administrator
                                        psInfo.UseShellExecute = True
                                        psInfo.FileName = path
                                        psInfo.Arguments = " -force"
                                        System.Diagnostics.Process.Start(psInfo)
                                        QuietInstall = True
                                    End If
                                End If
                                ' Recorded even in a quiet run, so the ribbon is not queued again
                                ' until a newer web version appears.
                                WriteValueToIni(WebUpdateCurrentVersionPath, VersionYear & "Ribbon", WebVersion_Ribbon)
                            Else
                                If QuietInstall = False Then
                                    MsgBox("There was an error updating the file " & sFile & ".  Try running the Update again or contact support@toolvendor.example if the problem persists." & _
           "  You may also try re-installing the latest version of the applications from www.toolvendor.example" & vbCrLf & vbCrLf & _
                                           ex.Message)
                                End If
                                ErrorOccurred = True
                            End If
                        Else
                            If QuietInstall = False Then
                                MsgBox("There was an error updating the file " & sFile & ".  Try running the Update again or contact support@toolvendor.example if the problem persists." & _
           "  You may also try re-installing the latest version of the applications from www.toolvendor.example" & vbCrLf & vbCrLf & _
                                       ex.Message)
                            End If
                            ErrorOccurred = True
                        End If
                    End If
                End Try
                GoTo SkipError
' Reached only by GoTo from the existence check; it falls through into SkipError, so the counter
' still advances.
NoInstallFolder:
                If QuietInstall = False Then
                    MsgBox("Unable to locate the install folder on this computer.  Verify that the tools are installed correctly or contact support@toolvendor.example if the problem persists.", , "Install Files not Found")
                End If

                ErrorOccurred = True
SkipError:
                ciTotal = ciTotal + 1
            Next

        Catch ex As Exception

            ' Any unexpected failure in the install stage ends the loop and marks the run as an
            ' error.
            If QuietInstall = False Then
                MsgBox("Error: " & ex.Message)
            End If
            ErrorOccurred = True

        End Try
        ' UpdateUI compares against these exact strings to show the final message and close the
        ' window, so changing either text here stops that.
        If ErrorOccurred Then
            LabelMessage = "Update Completed With Errors"
        Else
            LabelMessage = "Finished Update"
        End If
        Me.Dispatcher.BeginInvoke(New UpdateUIDelegate(AddressOf UpdateUI))
AllDone:
        ' A quiet run closes even when nothing was updated or errors occurred; UpdateUI may
        ' already have closed the window because of the final label.
        If QuietInstall Then
            Me.Dispatcher.BeginInvoke(New CloseUIDelegate(AddressOf CloseUI))
        End If
    End Sub
    Private Sub CloseUI()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Copies the shared fields onto the controls on the UI thread. Either final label triggers one
    ''' message (unless quiet) and Close; UpdateReported keeps a second queued call from repeating
    ''' them.
    ''' </summary>
    Private Sub UpdateUI()
        ProgBar.Value = ProgCurrent
        ProgBar.Maximum = ProgMax
        StatusLabel.Content = LabelMessage
        lblProgress.Content = ProgressMessage
        CancelButton.IsEnabled = Not (CancelDisable)
        ForceUpdateButton.IsEnabled = ShowForceUpdate
        If LabelMessage = "Update Completed With Errors" AndAlso Not UpdateReported Then
            UpdateReported = True
            If QuietInstall = False Then
                MsgBox("Update Completed With Errors", , "RF Tools Updater")
            End If
            Me.Close()
        ElseIf LabelMessage = "Finished Update" AndAlso Not UpdateReported Then
            UpdateReported = True
            If QuietInstall = False Then
                MsgBox("Finished Update", , "RF Tools Updater")
            End If
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Nothing runs here; DoWork queues its own final UI updates before it returns.
    ''' </summary>
    Private Sub BackgroundWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) _
        Handles BackgroundWorker.RunWorkerCompleted
    End Sub

    ''' <summary>
    ''' Only stops the current download; DoWork reacts through FileDownloadStopped and
    ''' UpdateCancelled.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        If MyFileDownload IsNot Nothing Then
            MyFileDownload.StopDownload()
        End If
    End Sub

    Private Sub LinkLabel_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles LinkLabel.MouseDown
        Try
            ' Opens the link through the shell; any failure shows the address in a message
            ' instead.
            System.Diagnostics.Process.Start("www.toolvendor.example")
        Catch ex As Exception
            MsgBox("Unable to open web page.  Please go to www.toolvendor.example", , "Web error")
        End Try

    End Sub

    ''' <summary>
    ''' Enabled only after a run found nothing to update; the rerun queues every component through
    ''' PerformForceUpdate.
    ''' </summary>
    Private Sub ForceUpdateButton_Click(sender As Object, e As RoutedEventArgs) Handles ForceUpdateButton.Click
        PerformForceUpdate = True
        BackgroundWorker.RunWorkerAsync()
    End Sub

    Private Sub ProxyLabel_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles ProxyLabel.MouseDown
        Dim ProxyDialog As New ProxySettings
        ' Shown modally, so the updater window waits until the dialog closes.
        ProxyDialog.ShowDialog()
    End Sub
End Class
