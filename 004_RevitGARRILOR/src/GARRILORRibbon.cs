/*
 * Builds a Revit ribbon tab of tool buttons when Revit loads the add-in, and checks for newer tool
 * libraries when Revit closes. OnStartup either removes leftover settings and manifest files or
 * calls CreateGARRILORRibbon. CreateGARRILORRibbon reads one show flag per button from a settings
 * ini in My Documents and points most buttons at a bridge assembly, preferring a downloaded copy.
 * OnShutdown picks one of two update routes by the user's domain name. CheckRibbonUpdates compares
 * file dates on a network share; the other route compares version strings from a local ini and a
 * downloaded ini, then offers to run an embedded updater. ReadValueFromIni parses the
 * '[Key]=value' lines that the settings and update files use.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Reflection;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using Autodesk.Revit.DB;
using Autodesk.Revit.Attributes;
using System.Runtime.InteropServices;


namespace Revit.GARRILOR
{
    /// <summary>
    /// OnStartup and OnShutdown below are the IExternalApplication entry points. Revit calls the
    /// first when it loads the add-in and the second when it closes.
    /// </summary>
    [TransactionAttribute(TransactionMode.Manual)]
    [RegenerationAttribute(RegenerationOption.Manual)]
    [JournalingAttribute(JournalingMode.NoCommandData)]

    public class GARRILORRibbon : IExternalApplication
    {
        /// <summary>
        /// Roaming per-user application data folder, evaluated once when the class is first used.
        /// Its Revit Addins subfolder holds the per-user manifest that OnStartup may delete.
        /// </summary>
        private static string UserAppDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        /// <summary>
        /// Machine-wide application data folder, where OnStartup looks for the install manager's
        /// bundle manifest.
        /// </summary>
        private static string AppDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        /// <summary>
        /// My Documents folder; the settings ini read by OnStartup lives in a subfolder here.
        /// </summary>
        private static string MyDocsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);

        /// <summary>
        /// Compared as a string with Revit's VersionNumber in CreateGARRILORRibbon; the ribbon is
        /// built only on an exact match.
        /// </summary>
        private const string VersionYear = "2018";

        /// <summary>
        /// Win32 call that returns the handle of the window the user is currently working in;
        /// within this class only GetActiveWindowTitle calls it.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        /// <summary>
        /// Copies up to count minus one characters of the window's title into the buffer and
        /// returns the number copied. It returns 0 when the window has no title or the call fails.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern int GetWindowText(IntPtr hWnd, StringBuilder text, int count);

        /// <summary>
        /// Frees a GDI object; LoadBitmap uses it to release the HBITMAP that
        /// System.Drawing.Bitmap.GetHbitmap allocates for each icon.
        /// </summary>
        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// Returns the title of the foreground window, or null when the title is empty or cannot be
        /// read. A title longer than 255 characters comes back cut to 255.
        /// </summary>
        private string GetActiveWindowTitle()
        {
            // Buffer size in characters; GetWindowText keeps one of these slots for the
            // terminating null, leaving 255 for text.
            const int nChars = 256;
            StringBuilder sb = new StringBuilder(nChars);
            IntPtr handle = GetForegroundWindow();

            // A zero return covers both "no title" and "failure", so callers cannot tell these
            // apart; both yield null.
            if (GetWindowText(handle, sb, nChars) > 0)
            {
                return sb.ToString();
            }
            return null;
        }

        /// <summary>
        /// Leftover state means the settings ini says the install manager created it, but that
        /// manager's manifest is gone. In that case the settings file and the per-user add-in
        /// manifest are deleted and no ribbon is built this session. Otherwise the ribbon is built.
        /// Any exception escaping either path is shown in a message box and reported to Revit as
        /// Failed.
        /// </summary>
        public Autodesk.Revit.UI.Result OnStartup(Autodesk.Revit.UI.UIControlledApplication application)
        {
            try
            {
                // Manifest path of the install manager under the machine-wide folder; its absence
                // is one half of the removal test below.
                string installmanagerpath = AppDataPath + "\\Autodesk\\ApplicationPlugins\\ZenvaRexToolsInstallManager2018.bundle\\ZenvaRexToolsInstallManager2018.addin";
                string installsettingspath = MyDocsPath + "\\RFTools Files\\RFSettings.ini";
                // ReadValueFromIni returns an empty string for a missing file or key, so a missing
                // settings file never triggers removal. The == comparison is ordinal, so only the
                // exact text True matches; true or TRUE fall through to building the ribbon.
                if (!File.Exists(installmanagerpath) && GARRILORRibbon.ReadValueFromIni("CreatedByInstallManager2018", installsettingspath) == "True")
                {
                    try
                    {
                        // Any failure in these deletions is swallowed, so a locked file stays in
                        // place with no message and startup still reports Succeeded.
                        File.Delete(installsettingspath);
                        string ribbonmanifestpath = UserAppDataPath + "\\Autodesk\\Revit\\Addins\\2018\\ZenvarexToolsForRevit2018.addin";
                        // File.Delete does not throw when the file is absent, so a manifest that
                        // is already gone is not an error here.
                        File.Delete(ribbonmanifestpath);
                    }
                    catch (Exception) { }
                }
                else
                {
                    // Normal path: creates the tab, its panels and their buttons from the current
                    // settings.
                    CreateGARRILORRibbon(application);
                }
                return Autodesk.Revit.UI.Result.Succeeded;
            }

            catch (Exception e)
            {
                // The full exception text, stack trace included, is shown before Failed is
                // returned to Revit.
                System.Windows.Forms.MessageBox.Show(e.ToString(), "Ribbon");
                return Autodesk.Revit.UI.Result.Failed;
            }
        }

        /// <summary>
        /// The domain name is uppercased before the Contains test, so the marker matches in any
        /// case. Matching users get the network-share check in CheckRibbonUpdates; all others get
        /// the web version check below, which may show dialogs and start an updater process. Each
        /// return statement in this method reports Succeeded, including the early return for a
        /// skipped version set.
        /// </summary>
        public Autodesk.Revit.UI.Result OnShutdown(Autodesk.Revit.UI.UIControlledApplication application)
        {
            if (System.Environment.UserDomainName.ToUpper().Contains("GARNETRA2") == true)
            {
                CheckRibbonUpdates();
            }
            else
            {
                string docpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                // The net values are the installed versions read from the local updates ini. The
                // web values come from the downloaded ini, or from fixed fallbacks when no such
                // file is on disk.
                string netparameterxfmrversion = null;
                string netaddinsversion = null;
                string netbridgeversion = null;
                string netformgraphversion = null;
                string netribbonversion = null;
                string webparameterxfmrversion = null;
                string webaddinsversion = null;
                string webbridgeversion = null;
                string webformgraphversion = null;
                string webribbonversion = null;
                string updatesfolder = docpath + "\\RFTools Files\\Updates\\";
                // CreateDirectory does nothing when the folder already exists; it makes sure both
                // the local ini and the download target have a folder.
                Directory.CreateDirectory(updatesfolder);
                string updatesinipath = updatesfolder + "Updates2018.ini";
                // Both branches read the same five keys. The else branch first calls
                // FileRoutines.CreateNewUpdateIni so there is a file to read. A key that is still
                // missing leaves its net version as an empty string.
                if (File.Exists(updatesinipath))
                {
                    netparameterxfmrversion = GARRILORRibbon.ReadValueFromIni("2018ParameterXfmr", updatesinipath);
                    netaddinsversion = GARRILORRibbon.ReadValueFromIni("2018AddIns", updatesinipath);
                    netbridgeversion = GARRILORRibbon.ReadValueFromIni("2018Bridge", updatesinipath);
                    netformgraphversion = GARRILORRibbon.ReadValueFromIni("2018FormGraph", updatesinipath);
                    netribbonversion = GARRILORRibbon.ReadValueFromIni("2018Ribbon", updatesinipath);
                }
                else
                {
                    FileRoutines.CreateNewUpdateIni();
                    netparameterxfmrversion = GARRILORRibbon.ReadValueFromIni("2018ParameterXfmr", updatesinipath);
                    netaddinsversion = GARRILORRibbon.ReadValueFromIni("2018AddIns", updatesinipath);
                    netbridgeversion = GARRILORRibbon.ReadValueFromIni("2018Bridge", updatesinipath);
                    netformgraphversion = GARRILORRibbon.ReadValueFromIni("2018FormGraph", updatesinipath);
                    netribbonversion = GARRILORRibbon.ReadValueFromIni("2018Ribbon", updatesinipath);
                }

                string webupdatesinipath = updatesfolder + "WebUpdates2018.ini";
                try
                {
                    // Downloads the current version list using the system default proxy and the
                    // logged-on user's credentials. Any failure, whether offline, refused by a
                    // proxy or an unwritable path, is ignored, and the check goes on with whatever
                    // file is already on disk.
                    System.Net.WebClient myWebClient = new System.Net.WebClient();
                    myWebClient.Proxy = System.Net.WebRequest.DefaultWebProxy;
                    myWebClient.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
                    myWebClient.DownloadFile("https://www.zenvarexprojects.com/updates/WebUpdates2018.ini", webupdatesinipath);
                }
                catch (Exception) { }
                // Key for the offered version set. It stays Temp when no downloaded ini exists, so
                // the skip comparison and any stored skip value then use Temp.
                string webversionsstr = "Temp";
                // A file left by an earlier successful download also passes this test, so after a
                // failed download the older web versions are still compared.
                if (File.Exists(webupdatesinipath))
                {
                    webparameterxfmrversion = GARRILORRibbon.ReadValueFromIni("2018ParameterXfmr", webupdatesinipath);
                    webaddinsversion = GARRILORRibbon.ReadValueFromIni("2018AddIns", webupdatesinipath);
                    webbridgeversion = GARRILORRibbon.ReadValueFromIni("2018Bridge", webupdatesinipath);
                    webformgraphversion = GARRILORRibbon.ReadValueFromIni("2018FormGraph", webupdatesinipath);
                    webribbonversion = GARRILORRibbon.ReadValueFromIni("2018Ribbon", webupdatesinipath);
                    webversionsstr = webparameterxfmrversion + webaddinsversion + webbridgeversion + webformgraphversion + webribbonversion;
                }
                else
                {
                    // Fallback web versions for when no web ini is on disk. webversionsstr is not
                    // rebuilt here, so it keeps the value Temp.
                    webparameterxfmrversion = "2.0.0.10";
                    webaddinsversion = "2.0.0.10";
                    webbridgeversion = "2.0.0.03";
                    webformgraphversion = "1.0.0.00";
                    webribbonversion = "2.0.0.03";
                }

                ////User does not want updates offered check desire to check again for new updates in case data got corrupted 

                string settingsinipath = docpath + "\\RFTools Files\\RFSettings.ini";
                // Returns an empty string when the settings file or key is absent. That never
                // equals webversionsstr, which is either Temp or a joined version list, so the
                // check goes on.
                string settingsRetrieval = GARRILORRibbon.ReadValueFromIni("2018UpdateVersionToSkip", settingsinipath);
                // Equal means the user earlier chose to skip exactly this version set in the
                // dialogs below, so shutdown ends without asking again.
                if (webversionsstr == settingsRetrieval)
                {
                    ////skip update as they do not want to do it again
                    return Autodesk.Revit.UI.Result.Succeeded;
                }

                // Holds the names of libraries whose web version is newer. It starts with one
                // empty slot and is resized to updatescount + 1 before each append. Example: if
                // only the bridge and ribbon are newer, it ends as 2018Bridge.dll, 2018Ribbon.dll
                // with updatescount 2. The prompt below depends only on updatescount.
                string[] revfilesneedingupdatestr = null;
                Array.Resize(ref revfilesneedingupdatestr, 1);
                int updatescount = 0;

                //If new IPN file has a later version than the installed IPN file queue IPN file for updates and iterate
                if (FileRoutines.CompareVersions(webparameterxfmrversion, netparameterxfmrversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount + 1);
                    revfilesneedingupdatestr[updatescount] = "2018ParameterXfmr.dll";
                    updatescount++;
                }
                if (FileRoutines.CompareVersions(webaddinsversion, netaddinsversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount + 1);
                    revfilesneedingupdatestr[updatescount] = "2018AddIns.dll";
                    updatescount++;
                }
                if (FileRoutines.CompareVersions(webbridgeversion, netbridgeversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount + 1);
                    revfilesneedingupdatestr[updatescount] = "2018Bridge.dll";
                    updatescount++;
                }
                if (FileRoutines.CompareVersions(webformgraphversion, netformgraphversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount + 1);
                    revfilesneedingupdatestr[updatescount] = "2018FormGraph.dll";
                    updatescount++;
                }

                //If new Ribbon file has a later version than the installed Ribbon file queue Ribbon file for updates 
                if (FileRoutines.CompareVersions(webribbonversion, netribbonversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount + 1);
                    revfilesneedingupdatestr[updatescount] = "2018Ribbon.dll";
                    updatescount++;
                }

                //If array has no files needing updates end sub
                if (updatescount == 0)
                {
                }
                else
                {
                    // Yes is the default button. Choosing No leads to a second prompt that can
                    // record this version set as skipped.
                    System.Windows.Forms.DialogResult updateAnswer = System.Windows.Forms.MessageBox.Show("New features for ZenvaRex Tools for Revit are now available.  Would you like to update now?\n\nRelease notes are available using the documentation button or on www.zenvarexprojects.com", "RF Tools Update", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question,
                    System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    if (updateAnswer == System.Windows.Forms.DialogResult.Yes)
                    {
                        try
                        {
                            ////write updater .exe to the RF Tools Files updates folder
                            string localInstaller = updatesfolder + "2018RFToolsWebUpdtr.exe";
                            // A path containing C: is treated as a local drive: the updater goes
                            // into the updates folder, with the temp folder as fallback if that
                            // write throws. Any other path, such as a Documents folder on a
                            // network location, tries temp first and the updates folder second. If
                            // both writes throw, the exception reaches the outer catch below.
                            if (localInstaller.Contains("C:") == true)  //harddrive installation, write locally
                            {
                                try
                                {
                                    // WriteAllBytes overwrites any earlier copy of the updater at
                                    // this path.
                                    System.IO.File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
                                }
                                catch (Exception)
                                {
                                    localInstaller = Path.GetTempPath() + "2018RFToolsWebUpdtr.exe";
                                    System.IO.File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
                                }
                            }
                            else  //server based installation, write updater to temp folder
                            {
                                try
                                {
                                    localInstaller = Path.GetTempPath() + "2018RFToolsWebUpdtr.exe";
                                    System.IO.File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
                                }
                                catch (Exception)
                                {
                                    localInstaller = updatesfolder + "2018RFToolsWebUpdtr.exe";
                                    System.IO.File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
                                }
                            }

                            ////End CopyInstallerFiles

                            ////force updates close run installer
                            ////start update process
                            System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo();
                            // With UseShellExecute, Windows opens the executable through the
                            // shell, as if it were double-clicked. Process.Start does not wait, so
                            // OnShutdown returns while the updater runs.
                            startInfo.UseShellExecute = true;
                            startInfo.FileName = localInstaller;
                            try
                            {
                                System.Diagnostics.Process.Start(startInfo);
                            }
                            catch (Exception)
                            {
                                // If the first start throws, it is retried once with an empty
                                // Verb. A second failure goes to the outer catch.
                                startInfo.Verb = "";
                                System.Diagnostics.Process.Start(startInfo);
                            }
                        }
                        catch (Exception exe)
                        {
                            // Failures whose message contains "being used", the wording of
                            // file-in-use IO errors, end silently. Every other failure is reported
                            // with its message.
                            if (exe.Message.Contains("being used") == true)
                            {
                            }
                            else
                            {
                                System.Windows.Forms.MessageBox.Show("The update could not be started: " + exe.Message, "RF Tools Update");
                            }
                        }
                    }
                    else ////if user says that they do not want to update, save the date and ask not to ask again 
                    {
                        // Shown only after the user declined to update. Yes stores webversionsstr
                        // under the skip key, so the next shutdown with the same version set
                        // returns early at the skip check. When no web ini was found, the stored
                        // value is Temp.
                        System.Windows.Forms.DialogResult skipAnswer = System.Windows.Forms.MessageBox.Show("Would you like to skip this update?  You will not be reminded until a newer version is available.", "RF Tools Update", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question,
                        System.Windows.Forms.MessageBoxDefaultButton.Button1);
                        if (skipAnswer == System.Windows.Forms.DialogResult.Yes)
                        {
                            FileRoutines.WriteorCreateValueAndIni(settingsinipath, "2018UpdateVersionToSkip", webversionsstr);
                            System.Windows.Forms.MessageBox.Show("Skipped.  Use the Get Updates button at any time to manually update.  You can also download the latest .exe installer from www.zenvarexprojects.com to receive the latest features.", "RF Tools Update Skipped");
                        }
                    }
                }
                //End CheckforUpdates
            }
            return Autodesk.Revit.UI.Result.Succeeded;
        }

        /// <summary>
        /// Checks the Revit version, picks the settings ini, reads one show flag per button and
        /// chooses the assembly the buttons call. It then creates the tab and up to three panels:
        /// shared tools, MEP tools and Settings. Each button names its command by full class name,
        /// and Revit looks that class up in the assembly given beside it, so the names must match
        /// classes in that assembly.
        /// </summary>
        private void CreateGARRILORRibbon(UIControlledApplication application)
        {
            // The help path is found by replacing the ribbon dll's file name in this assembly's
            // location with a relative help page. If the assembly file has a different name,
            // Replace finds no match and the path stays the dll's own path.
            string helpFilePath = System.Reflection.Assembly.GetExecutingAssembly().Location.Replace("2018Ribbon.dll", "Help/ZenvarexToolsForRevit2018Help.htm");
            ContextualHelp contextHelp = new ContextualHelp(ContextualHelpType.ChmFile, helpFilePath);

            //get application version number
            if (application.ControlledApplication.VersionNumber != VersionYear)
            {
                System.Windows.Forms.MessageBox.Show("This version of Revit appears to be unsupported by this application.  Please contact the supplier if you feel you have received this in error.", "RFTools Version Exception");
                return;
            }
            else
            {
                ////special case for custom tabs
                bool GarnetraCustomTabs = false;
                bool HelpCompiledFile = true;

                string docpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                string RFToolsFilesPath = docpath + "\\RFTools Files\\";

                // Creating the folder is best-effort. If it fails, the reads below find no file
                // and every setting takes its default.
                try
                {
                    Directory.CreateDirectory(RFToolsFilesPath);
                }
                catch (Exception)
                {
                }

                string settingsIniFullName = RFToolsFilesPath + "RFSettings.ini";

                //check if using custom settings
                if (GARRILORRibbon.ReadValueFromIni("UseNetworkSettings", settingsIniFullName).ToLower() == "true")
                {
                    settingsIniFullName = GARRILORRibbon.ReadValueFromIni("NetworkSettingsFilePath", settingsIniFullName);
                }
                // Tab name from settings; an empty or missing value falls back to a fixed default
                // name.
                string toolbarNameStr = GARRILORRibbon.ReadValueFromIni("ToolBarName", settingsIniFullName);
                if (string.IsNullOrEmpty(toolbarNameStr))
                {
                    toolbarNameStr = "RF Tools";
                }

                //Read RF Tools Settings File
                bool showParameterTransformer;
                // A button is hidden only when its key reads false, in any case. A missing file, a
                // missing key or any other text, such as no, leaves it shown. For example,
                // [ShowButton_ParameterTransformer]=False hides the Model Manager button, while an
                // absent key shows it. The flags that follow use the same rule.
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ParameterTransformer", settingsIniFullName).ToLower() == "false")
                {
                    showParameterTransformer = false;
                }
                else
                {
                    showParameterTransformer = true;
                }

                bool showSectionBox;
                // Controls the whole 3D Sections pulldown; its six child commands cannot be hidden
                // one by one.
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_3DSections", settingsIniFullName).ToLower() == "false")
                {
                    showSectionBox = false;
                }
                else
                {
                    showSectionBox = true;
                }

                bool showSchedulerTool;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ParameterScheduler", settingsIniFullName).ToLower() == "false")
                {
                    showSchedulerTool = false;
                }
                else
                {
                    showSchedulerTool = true;
                }

                bool showProjectSetup;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ProjectSetup", settingsIniFullName).ToLower() == "false")
                {
                    showProjectSetup = false;
                }
                else
                {
                    showProjectSetup = true;
                }

                bool showParameterLinker;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ParameterLinker", settingsIniFullName).ToLower() == "false")
                {
                    showParameterLinker = false;
                }
                else
                {
                    showParameterLinker = true;
                }

                bool showDraftXLTool;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_DraftXL", settingsIniFullName).ToLower() == "false")
                {
                    showDraftXLTool = false;
                }
                else
                {
                    showDraftXLTool = true;
                }

                bool showElementTagTool;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ElementTag", settingsIniFullName).ToLower() == "false")
                {
                    showElementTagTool = false;
                }
                else
                {
                    showElementTagTool = true;
                }

                bool showOpenProjectFolderTool;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ProjectFolder", settingsIniFullName).ToLower() == "false")
                {
                    showOpenProjectFolderTool = false;
                }
                else
                {
                    showOpenProjectFolderTool = true;
                }

                bool showExportRVTNWCTool;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ExportRVTNWC", settingsIniFullName).ToLower() == "false")
                {
                    showExportRVTNWCTool = false;
                }
                else
                {
                    showExportRVTNWCTool = true;
                }

                // Controls only the ray cast pulldown. Zoom Selection and Open CAD Link have their
                // own flags and can appear without it.
                bool showRayCastTools;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_RayCastTools", settingsIniFullName).ToLower() == "false")
                {
                    showRayCastTools = false;
                }
                else
                {
                    showRayCastTools = true;
                }

                bool showZoomSelection;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ZoomSelection", settingsIniFullName).ToLower() == "false")
                {
                    showZoomSelection = false;
                }
                else
                {
                    showZoomSelection = true;
                }

                bool showOpenCADLink;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_OpenCADLink", settingsIniFullName).ToLower() == "false")
                {
                    showOpenCADLink = false;
                }
                else
                {
                    showOpenCADLink = true;
                }

                // Hides the Circuiting pulldown and its four child commands together.
                bool showCircuitTools;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_Circuiting", settingsIniFullName).ToLower() == "false")
                {
                    showCircuitTools = false;
                }
                else
                {
                    showCircuitTools = true;
                }

                bool showFreeMove;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_FreeMove", settingsIniFullName).ToLower() == "false")
                {
                    showFreeMove = false;
                }
                else
                {
                    showFreeMove = true;
                }

                bool showSpaceZoneTools;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_SpaceAndZoneTools", settingsIniFullName).ToLower() == "false")
                {
                    showSpaceZoneTools = false;
                }
                else
                {
                    showSpaceZoneTools = true;
                }

                // Affects only the Get Updates button; the check in OnShutdown runs whatever this
                // flag says.
                bool showGetUpdatesButton;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_GetUpdates", settingsIniFullName).ToLower() == "false")
                {
                    showGetUpdatesButton = false;
                }
                else
                {
                    showGetUpdatesButton = true;
                }

                // Licensing button flag. Customize Toolbar and Documentation have no flag and are
                // always added.
                bool showLicensingButton;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_Licensing", settingsIniFullName).ToLower() == "false")
                {
                    showLicensingButton = false;
                }
                else
                {
                    showLicensingButton = true;
                }

                // Most buttons call command classes in the bridge assembly. Its path is found by
                // swapping the file name in this assembly's path, so the bridge is expected next
                // to the ribbon dll.
                string dllAddInPath = System.Reflection.Assembly.GetExecutingAssembly().Location.Replace("2018Ribbon.dll", "2018Bridge.dll");

                // With the custom-tabs switch false, the else branch runs: a bridge dll placed in
                // the updated-libraries folder under My Documents takes priority over the
                // installed one.
                if (GarnetraCustomTabs == true)
                {
                    toolbarNameStr = "GARNETRA";
                }
                else
                {
                    //use updated bridge library if one has been downloaded
                    docpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    string updatedBridgePath = docpath + "\\RFTools Files\\Updates\\2018UpdatedLibraries\\2018Bridge.dll";
                    if (File.Exists(updatedBridgePath))
                    {
                        dllAddInPath = updatedBridgePath;
                    }
                }

                // Every panel below is attached to the tab by this same name.
                application.CreateRibbonTab(toolbarNameStr);

                //create shared ribbon panel
                string sharedPanelName = "Shared Tools";
                RibbonPanel sharedPanel = null;
                // The shared panel is created only when at least one of its twelve buttons is
                // enabled. Every later addition to sharedPanel sits under one of these same flags,
                // so it is not used while null.
                if (showRayCastTools | showZoomSelection | showOpenCADLink | showOpenProjectFolderTool | showDraftXLTool | showParameterLinker | showSchedulerTool | showSectionBox | showParameterTransformer | showElementTagTool | showProjectSetup | showExportRVTNWCTool)
                {
                    sharedPanel = application.CreateRibbonPanel(toolbarNameStr, sharedPanelName);
                }

                if (showParameterTransformer)
                {
                    //Model Manager/Parameter Transformer
                    PushButtonData pmButtonData = new PushButtonData("ParameterTransformer", "Model Manager\n/Parameter Transformer", dllAddInPath, "Revit.GARRILOR.Updateparametermodifier");
                    // AddItem returns the created item; the cast gives access to the push button's
                    // tooltip, images and help.
                    PushButton pmButton = sharedPanel.AddItem(pmButtonData) as PushButton;
                    pmButton.ToolTip = "Export and import data to/from Excel. Advanced filtering of elements based on parameter or property values.  Modify parameter data of multiple families and categories simultaneously.";
                    // Image is the small icon and LargeImage the large one; both come from
                    // embedded bitmaps converted by LoadBitmap.
                    pmButton.Image = LoadBitmap(Ribbon.Properties.Resources.ParameterTransformer16);
                    pmButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.ParameterTransformer32);
                    // Extended text shown when the tooltip expands, built as one string with one
                    // bullet per line.
                    string extraInfoPM = "Model Manager/Parameter Transformer Features:\n";
                    extraInfoPM += "\n     •  Perform advanced filtering of elements by parameter or property values";
                    extraInfoPM += "\n     •  Export element data to Excel for advanced manipulation, concatenation, and calculations";
                    extraInfoPM += "\n     •  Import modified data from Excel into Revit elements";
                    extraInfoPM += "\n     •  Search and export model data including parameters, locations, creator of elements, etc.";
                    extraInfoPM += "\n     •  Modify parameters of multiple families and categories simultaneously and export to shared Excel schedule ";
                    extraInfoPM += "\n     •  Automatically fill out parameter values with sequential numbering";
                    extraInfoPM += "\n     •  Find and replace text in parameter values";
                    extraInfoPM += "\n     •  Filter and select project settings like copying and pasting only selected view templates between projects";
                    extraInfoPM += "\n     •  Edit Key Schedules using Excel";
                    extraInfoPM += "\n     •  Create new shared parameters with associated data when importing from Excel";
                    extraInfoPM += "\n     •  Query and export linked model data";
                    extraInfoPM += "\n     •  Rename family types using Excel";
                    extraInfoPM += "\n     •  Purge categories or filtered selection out of a model";
                    extraInfoPM += "\n     •  Insert existing views onto existing sheets by specifying a sheet number in Excel";
                    extraInfoPM += "\n     •  Control alignment and view visual styles of all viewports using Excel";
                    pmButton.LongDescription = extraInfoPM;
                    if (HelpCompiledFile == true)
                        pmButton.SetContextualHelp(contextHelp);
                }

                if (showSectionBox)
                {
                    //3D Sections
                    PulldownButtonData sectionsPullButtonData = new PulldownButtonData("3DViews", "3D Sections");
                    sectionsPullButtonData.ToolTip = "Create custom 3D section boxes for coordination";
                    sectionsPullButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    sectionsPullButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    if (HelpCompiledFile == true)
                        sectionsPullButtonData.SetContextualHelp(contextHelp);
                    PulldownButton sectionsPullButton = sharedPanel.AddItem(sectionsPullButtonData) as PulldownButton;

                    // Children are added with AddPushButton in the order they should appear in the
                    // drop-down list.
                    PushButton drawBoxButton = sectionsPullButton.AddPushButton(new PushButtonData("3DBox", "Draw Box", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsDrawBox"));
                    drawBoxButton.ToolTip = "Draw a rectangle to create a 3D Section Box of your selection";
                    drawBoxButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    drawBoxButton.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    if (HelpCompiledFile == true)
                        drawBoxButton.SetContextualHelp(contextHelp);

                    PushButton drawBoxCutPlaneButton = sectionsPullButton.AddPushButton(new PushButtonData("3DBoxShowCutPlane", "Draw Box (Show Cut Plane)", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsDrawBoxShowCutPlane"));
                    drawBoxCutPlaneButton.ToolTip = "Draw a rectangle to create a 3D Section Box of your selection based on the current view range.  Show the cut plane of the current view range.";
                    drawBoxCutPlaneButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    drawBoxCutPlaneButton.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    if (HelpCompiledFile == true)
                        drawBoxCutPlaneButton.SetContextualHelp(contextHelp);

                    PushButton selectedItemsButton = sectionsPullButton.AddPushButton(new PushButtonData("SelectedItems", "Selected Items", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsSelectedItems"));
                    selectedItemsButton.ToolTip = "Create a 3D Section Box around your selected items";
                    selectedItemsButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    selectedItemsButton.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    if (HelpCompiledFile == true)
                        selectedItemsButton.SetContextualHelp(contextHelp);

                    PushButton levelOnlyButton = sectionsPullButton.AddPushButton(new PushButtonData("3DLevelOnly", "Current Level", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsLevelOnly"));
                    levelOnlyButton.ToolTip = "Create a new 3D View for the current level";
                    levelOnlyButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.FloorPlan3D32);
                    levelOnlyButton.Image = LoadBitmap(Ribbon.Properties.Resources.FloorPlan3D16);
                    if (HelpCompiledFile == true)
                        levelOnlyButton.SetContextualHelp(contextHelp);

                    PushButton levelCeilingButton = sectionsPullButton.AddPushButton(new PushButtonData("3DCeiling", "Current Level Ceiling", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsCeiling"));
                    levelCeilingButton.ToolTip = "Create a new 3D View for the ceiling space of the current level (Use tool in 3D view or other non-plan view to create for all levels)";
                    levelCeilingButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CeilingSlice32);
                    levelCeilingButton.Image = LoadBitmap(Ribbon.Properties.Resources.CeilingSlice16);
                    if (HelpCompiledFile == true)
                        levelCeilingButton.SetContextualHelp(contextHelp);

                    // Unlike the current-level entries, this command makes one view per level, so
                    // it takes no level from the active view.
                    PushButton allLevelsButton = sectionsPullButton.AddPushButton(new PushButtonData("3DLevels", "All Levels", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViews"));
                    allLevelsButton.ToolTip = "Create a new 3D View for each level in the project";
                    allLevelsButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.LevelSlice32);
                    allLevelsButton.Image = LoadBitmap(Ribbon.Properties.Resources.LevelSlice16);
                    if (HelpCompiledFile == true)
                        allLevelsButton.SetContextualHelp(contextHelp);
                }

                if (showSchedulerTool)
                {
                    //Parameter Scheduler
                    PushButtonData psButtonData = new PushButtonData("ParamScheduler", "Parameter\nScheduler", dllAddInPath, "Revit.GARRILOR.UpdateFamilyParamScheduler2");
                    // Here the icons, tooltip and help are set on the data object before AddItem,
                    // so the returned button is never needed.
                    psButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.ParameterScheduler16);
                    psButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.ParameterScheduler32);
                    psButtonData.ToolTip = "Import, export, and transfer Shared Parameters between projects, families, and Shared Parameter Files.";
                    if (HelpCompiledFile == true)
                        psButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(psButtonData);
                }

                if (showProjectSetup)
                {
                    //Project Setup
                    PushButtonData uvsButtonData = new PushButtonData("ProjectSetup", "Project\nSetup", dllAddInPath, "Revit.GARRILOR.UpdateCreateViewsAndSheets");
                    uvsButtonData.ToolTip = "Automate project setup including sheets and views from templates or Excel list.";
                    uvsButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.ProjectSetup16);
                    uvsButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.ProjectSetup32);
                    if (HelpCompiledFile == true)
                        uvsButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(uvsButtonData);
                }

                if (showParameterLinker)
                {
                    //Parameter Linker 
                    PushButtonData plButtonData = new PushButtonData("ParameterLinker", "Parameter\nLinker", dllAddInPath, "Revit.GARRILOR.UpdatePLinker");
                    plButtonData.ToolTip = "Link parameter values and synchronize between elements including reading from those in linked models.  Link diagrams to floor plans, rooms to spaces, and more.";
                    plButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.Parameter_Linker16);
                    plButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.Parameter_Linker32);
                    if (HelpCompiledFile == true)
                        plButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(plButtonData);
                }

                if (showDraftXLTool)
                {
                    //DraftXL 
                    PushButtonData dxlButtonData = new PushButtonData("DraftXL", "DraftXL", dllAddInPath, "Revit.GARRILOR.UpdateDXL");
                    dxlButtonData.ToolTip = "Convert Excel File to Revit Drafting View or CAD File";
                    dxlButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.DraftXL16);
                    dxlButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.DraftXL32);
                    if (HelpCompiledFile == true)
                        dxlButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(dxlButtonData);
                }

                if (showElementTagTool)
                {
                    //Element Tagger 
                    PushButtonData etButtonData = new PushButtonData("ElementTag", "Element\nTagger", dllAddInPath, "Revit.GARRILOR.UpdateElementTag");
                    etButtonData.ToolTip = "Tag all elements in multiple views and define preset tags with preset offsets.";
                    etButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.ElementTagger16);
                    etButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.ElementTagger32);
                    if (HelpCompiledFile == true)
                        etButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(etButtonData);
                }

                if (showOpenProjectFolderTool)
                {
                    //OpenProjectFolder 
                    PushButtonData openProjectFolderButtonData = new PushButtonData("OpenProjectFolder", "Project\nFolder", dllAddInPath, "Revit.GARRILOR.UpdateOpenProjectFolder");
                    openProjectFolderButtonData.ToolTip = "Open Project Folder";
                    openProjectFolderButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.folder16);
                    openProjectFolderButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.folder32);
                    if (HelpCompiledFile == true)
                        openProjectFolderButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(openProjectFolderButtonData);
                }

                if (showExportRVTNWCTool)
                {
                    //ExportRVTNWC 
                    PushButtonData exportButtonData = new PushButtonData("ExportRVTNWC", "RVT/NWC\nExport", dllAddInPath, "Revit.GARRILOR.UpdateModelExport");
                    exportButtonData.ToolTip = "Export model and/or links to a backup folder.  Works with BIM360 projects.";
                    exportButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.RvtExport16);
                    exportButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RvtExport32);
                    if (HelpCompiledFile == true)
                        exportButtonData.SetContextualHelp(contextHelp);
                    sharedPanel.AddItem(exportButtonData);
                }

                // Ray cast pulldown, Zoom Selection and Open CAD Link share one vertical stack.
                // All three data objects are built whenever any one is enabled, and only the
                // enabled ones are added.
                if (showRayCastTools | showZoomSelection | showOpenCADLink)
                {
                    //ray cast tools
                    PulldownButtonData rayCastPullButtonData = new PulldownButtonData("RayCastTools", "Ray Cast Tools");
                    rayCastPullButtonData.ToolTip = "Cast vector rays to find closest geometry for moving or hosting.";
                    rayCastPullButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceCreator16);
                    rayCastPullButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceCreator32);
                    if (HelpCompiledFile == true)
                        rayCastPullButtonData.SetContextualHelp(contextHelp);

                    // Zoom Selection is a plain button in the stack, not a child of the ray cast
                    // pulldown, so it can be shown alone.
                    PushButtonData zoomSelectPushButtonData = new PushButtonData("ZoomSelection", "Zoom Selection", dllAddInPath, "Revit.GARRILOR.UpdateShowSelection");
                    zoomSelectPushButtonData.ToolTip = "Zoom to fit around current selected elements";
                    zoomSelectPushButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.magnify16);
                    zoomSelectPushButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.magnify32);
                    if (HelpCompiledFile == true)
                        zoomSelectPushButtonData.SetContextualHelp(contextHelp);

                    // Open CAD Link is, like Zoom Selection, a stand-alone button that may be
                    // stacked or added alone.
                    PushButtonData openCADLinkPushButtonData = new PushButtonData("OpenCADLink", "Open CAD Link", dllAddInPath, "Revit.GARRILOR.UpdateOpenSelectedLink");
                    openCADLinkPushButtonData.ToolTip = "Open selected linked CAD file for editing.";

                    openCADLinkPushButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.LinkCAD32);
                    openCADLinkPushButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.LinkCAD16);
                    if (HelpCompiledFile == true)
                        openCADLinkPushButtonData.SetContextualHelp(contextHelp);

                    // Assigned only in the branches where showRayCastTools is true. The child
                    // buttons below are added under that same test, so they never run against a
                    // null pulldown.
                    PulldownButton rayCastPullButton = null;

                    //create ray cast items determine if all stacked or not
                    if (showRayCastTools == true && showZoomSelection == true && showOpenCADLink == true)
                    {
                        //stack all items
                        IList<RibbonItem> rayCastStackedItems = sharedPanel.AddStackedItems(rayCastPullButtonData, zoomSelectPushButtonData, openCADLinkPushButtonData);
                        rayCastPullButton = rayCastStackedItems[0] as PulldownButton;
                    }
                    else if (showRayCastTools == true && showZoomSelection == true & showOpenCADLink == false)
                    {
                        //stack two items
                        IList<RibbonItem> rayCastStackedItems = sharedPanel.AddStackedItems(rayCastPullButtonData, zoomSelectPushButtonData);
                        rayCastPullButton = rayCastStackedItems[0] as PulldownButton;
                    }
                    else if (showRayCastTools == true && showZoomSelection == false && showOpenCADLink == false)
                    {
                        //single item only
                        rayCastPullButton = sharedPanel.AddItem(rayCastPullButtonData) as PulldownButton;
                    }
                    else if (showRayCastTools == true && showZoomSelection == false && showOpenCADLink == true)
                    {
                        //stack two items
                        IList<RibbonItem> rayCastStackedItems = sharedPanel.AddStackedItems(rayCastPullButtonData, openCADLinkPushButtonData);
                        rayCastPullButton = rayCastStackedItems[0] as PulldownButton;
                    }
                    else if (showRayCastTools == false && showZoomSelection == true && showOpenCADLink == true)
                    {
                        //stack two items
                        sharedPanel.AddStackedItems(zoomSelectPushButtonData, openCADLinkPushButtonData);
                    }
                    else if (showRayCastTools == false && showZoomSelection == true && showOpenCADLink == false)
                    {
                        //single item only
                        sharedPanel.AddItem(zoomSelectPushButtonData);
                    }
                    else if (showRayCastTools == false && showZoomSelection == false && showOpenCADLink == true)
                    {
                        //single item only
                        sharedPanel.AddItem(openCADLinkPushButtonData);
                    }
                    else
                    {
                        //no items are to be shown, panel will not show up due to no buttons
                    }

                    if (showRayCastTools)
                    {
                        // Child commands of the ray cast pulldown, in drop-down order: move down,
                        // move up, move to the closest wall, then copy windows.
                        PushButton moveDownButton = rayCastPullButton.AddPushButton(new PushButtonData("RayCastMoveDown", "Ray Cast Move - Down", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceMoveDown"));
                        moveDownButton.ToolTip = "Move element down to nearest surface (e.g. Roof or Site Topography).  Note: Some constraints or family editor templates used may prevent elements from moving.";
                        moveDownButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveDown32red);
                        moveDownButton.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveDown16red);
                        if (HelpCompiledFile == true)
                            moveDownButton.SetContextualHelp(contextHelp);

                        PushButton moveUpButton = rayCastPullButton.AddPushButton(new PushButtonData("RayCasteMoveUp", "Ray Cast Move - Up", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceMoveUp"));
                        moveUpButton.ToolTip = "Move element up to nearest surface (e.g. Ceiling or Floor).  Note: Some constraints or family editor templates used may prevent elements from moving.";
                        moveUpButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveUp32red);
                        moveUpButton.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveUp16red);
                        if (HelpCompiledFile == true)
                            moveUpButton.SetContextualHelp(contextHelp);

                        PushButton moveToClosestWallButton = rayCastPullButton.AddPushButton(new PushButtonData("RayCastMoveToClosestWall", "Ray Cast Move - Closest Wall", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceMoveToClosestWall"));
                        moveToClosestWallButton.ToolTip = "Move element to nearest wall.";
                        moveToClosestWallButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveLeftRight32);
                        moveToClosestWallButton.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveLeftRight16);
                        if (HelpCompiledFile == true)
                            moveToClosestWallButton.SetContextualHelp(contextHelp);

                        PushButton copyWindowsButton = rayCastPullButton.AddPushButton(new PushButtonData("RayCastElementCopy", "Ray Cast Element Copy: Windows", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceCopyWindows"));
                        copyWindowsButton.ToolTip = "Energy Modeling Tool: Copy windows from linked model to walls in current model.";
                        copyWindowsButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CopyWindows32);
                        copyWindowsButton.Image = LoadBitmap(Ribbon.Properties.Resources.CopyWindows16);
                        if (HelpCompiledFile == true)
                            copyWindowsButton.SetContextualHelp(contextHelp);
                    }
                }

                //create new ribbon panel
                string mepPanelName = "MEP Tools";
                RibbonPanel mepPanel = null;
                // The MEP panel exists only when at least one of its three items is enabled. The
                // block below uses the same condition and the same stacking scheme as the ray cast
                // group.
                if (showCircuitTools | showFreeMove | showSpaceZoneTools)
                {
                    mepPanel = application.CreateRibbonPanel(toolbarNameStr, mepPanelName);
                }

                if (showCircuitTools | showFreeMove | showSpaceZoneTools)
                {
                    //Circuiting Tools
                    PulldownButtonData circuitingPullButtonData = new PulldownButtonData("Circuiting", "Circuiting");
                    circuitingPullButtonData.ToolTip = "Circuiting Tools";
                    circuitingPullButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.CktMove16);
                    circuitingPullButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CktMove32);
                    if (HelpCompiledFile == true)
                        circuitingPullButtonData.SetContextualHelp(contextHelp);

                    // Free Move and Space And Zone Tools are stand-alone buttons; only the
                    // circuiting pulldown gets children.
                    PushButtonData freeMoveButtonData = new PushButtonData("FreeMove", "Free Move", dllAddInPath, "Revit.GARRILOR.UpdateFreeMove");
                    freeMoveButtonData.ToolTip = "Move elements freely without losing circuit information.  NOTE: Certain constraints set within the family editor may prevent some types of elements from being moved away from their host.";
                    freeMoveButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.move16);
                    freeMoveButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.move32);
                    if (HelpCompiledFile == true)
                        freeMoveButtonData.SetContextualHelp(contextHelp);

                    PushButtonData spaceZoneButtonData = new PushButtonData("SpaceAndZoneTools", "Space And Zone Tools", dllAddInPath, "Revit.GARRILOR.UpdateSpaceAndZoneTools");
                    spaceZoneButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                    spaceZoneButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RFLogo32);
                    spaceZoneButtonData.ToolTip = "Tools for creating and naming spaces and zones.";
                    if (HelpCompiledFile == true)
                        spaceZoneButtonData.SetContextualHelp(contextHelp);

                    // Assigned only when circuiting is enabled, which matches the test that adds
                    // its child buttons.
                    PulldownButton circuitingPullButton = null;
                    if (showCircuitTools == true && showFreeMove == true && showSpaceZoneTools == true)
                    {
                        IList<RibbonItem> mepStackedItems = mepPanel.AddStackedItems(circuitingPullButtonData, freeMoveButtonData, spaceZoneButtonData);
                        circuitingPullButton = mepStackedItems[0] as PulldownButton;
                    }
                    else if (showCircuitTools == true && showFreeMove == true && showSpaceZoneTools == false)
                    {
                        IList<RibbonItem> mepStackedItems = mepPanel.AddStackedItems(circuitingPullButtonData, freeMoveButtonData);
                        circuitingPullButton = mepStackedItems[0] as PulldownButton;
                    }
                    else if (showCircuitTools == true && showFreeMove == false && showSpaceZoneTools == false)
                    {
                        circuitingPullButton = mepPanel.AddItem(circuitingPullButtonData) as PulldownButton;
                    }
                    else if (showCircuitTools == true && showFreeMove == false && showSpaceZoneTools == true)
                    {
                        IList<RibbonItem> mepStackedItems = mepPanel.AddStackedItems(circuitingPullButtonData, spaceZoneButtonData);
                        circuitingPullButton = mepStackedItems[0] as PulldownButton;
                    }
                    else if (showCircuitTools == false && showFreeMove == true && showSpaceZoneTools == true)
                    {
                        mepPanel.AddStackedItems(freeMoveButtonData, spaceZoneButtonData);
                    }
                    else if (showCircuitTools == false && showFreeMove == true && showSpaceZoneTools == false)
                    {
                        mepPanel.AddItem(freeMoveButtonData);
                    }
                    else if (showCircuitTools == false && showFreeMove == false && showSpaceZoneTools == true)
                    {
                        mepPanel.AddItem(spaceZoneButtonData);
                    }
                    else
                    {

                    }

                    // Child commands of the circuiting pulldown, in drop-down order.
                    if (showCircuitTools == true)
                    {
                        PushButton removeFromCktButton = circuitingPullButton.AddPushButton(new PushButtonData("RemoveFromCkt", "Remove From Circuit", dllAddInPath, "Revit.GARRILOR.UpdateRemoveFromCkt"));
                        removeFromCktButton.ToolTip = "Remove selected elements from circuits";
                        removeFromCktButton.Image = LoadBitmap(Ribbon.Properties.Resources.Disconnect16);
                        removeFromCktButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.Disconnect32);
                        if (HelpCompiledFile == true)
                            removeFromCktButton.SetContextualHelp(contextHelp);

                        PushButton mergeCktsButton = circuitingPullButton.AddPushButton(new PushButtonData("MergeCkts", "Merge/Move Circuits", dllAddInPath, "Revit.GARRILOR.UpdateMergeCkts"));
                        mergeCktsButton.ToolTip = "Merge selected circuits or move all circuits to a new panel";
                        mergeCktsButton.Image = LoadBitmap(Ribbon.Properties.Resources.CktMove16);
                        mergeCktsButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CktMove32);
                        if (HelpCompiledFile == true)
                            mergeCktsButton.SetContextualHelp(contextHelp);

                        PushButton cktRenameRatingToggle = circuitingPullButton.AddPushButton(new PushButtonData("CktNameAndRating", "SPARE Rating/Rename", dllAddInPath, "Revit.GARRILOR.UpdateCktNameAndRating"));
                        cktRenameRatingToggle.ToolTip = "Capitalize SPARE and SPACE names in schedules and set default breaker rating to 20A.";
                        cktRenameRatingToggle.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                        cktRenameRatingToggle.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RFLogo32);
                        if (HelpCompiledFile == true)
                            cktRenameRatingToggle.SetContextualHelp(contextHelp);

                        PushButton cktHomeRunCreatorToggle = circuitingPullButton.AddPushButton(new PushButtonData("CreateHomeRuns", "Create Home Runs", dllAddInPath, "Revit.GARRILOR.UpdateHomeRunCreator"));
                        cktHomeRunCreatorToggle.ToolTip = "Create a home run for each circuit in the view.";
                        cktHomeRunCreatorToggle.Image = LoadBitmap(Ribbon.Properties.Resources.HomeRunCreate16);
                        cktHomeRunCreatorToggle.LargeImage = LoadBitmap(Ribbon.Properties.Resources.HomeRunCreate32);
                        if (HelpCompiledFile == true)
                            cktHomeRunCreatorToggle.SetContextualHelp(contextHelp);

                    }
                }

                // HelpCompiledFile is always true here, so the Settings panel with Customize
                // Toolbar and Documentation is always created, whatever the show flags say.
                if (HelpCompiledFile == true)
                {
                    string settingsPanelName = "Settings";
                    RibbonPanel settingsPanel = application.CreateRibbonPanel(toolbarNameStr, settingsPanelName);

                    //settings tab 
                    if (showGetUpdatesButton)
                    {
                        //Updates
                        PushButtonData updatesButtonData = new PushButtonData("Updates", "Get Updates", System.Reflection.Assembly.GetExecutingAssembly().Location, "Revit.GARRILOR.ManualUpdatesCheck");
                        PushButton updatesButton = settingsPanel.AddItem(updatesButtonData) as PushButton;
                        updatesButton.ToolTip = "Check for updates.";
                        updatesButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RF_Download32);
                        updatesButton.Image = LoadBitmap(Ribbon.Properties.Resources.RF_Download16);
                        updatesButton.SetContextualHelp(contextHelp);
                    }

                    //Customize Toolbar
                    PushButtonData customizeButtonData = new PushButtonData("Customize", "Customize\nToolbar", dllAddInPath, "Revit.GARRILOR.ConfigureToolbar");
                    PushButton customizeButton = settingsPanel.AddItem(customizeButtonData) as PushButton;
                    customizeButton.ToolTip = "Show/Hide Tools and Buttons.";
                    customizeButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.Survey32);
                    customizeButton.Image = LoadBitmap(Ribbon.Properties.Resources.Survey16);
                    customizeButton.SetContextualHelp(contextHelp);

                    if (showLicensingButton)
                    {
                        //License 
                        PushButtonData licenseButtonData = new PushButtonData("License", "Licensing/\nActivation", dllAddInPath, "Revit.GARRILOR.UpdateLicenseInfo");
                        PushButton licenseButton = settingsPanel.AddItem(licenseButtonData) as PushButton;
                        licenseButton.ToolTip = "View or activate your license information.";
                        licenseButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.key32);
                        licenseButton.Image = LoadBitmap(Ribbon.Properties.Resources.key16);
                        licenseButton.SetContextualHelp(contextHelp);
                    }

                    //Documentation
                    PushButtonData documentationButtonData = new PushButtonData("Documentation", "Documentation", System.Reflection.Assembly.GetExecutingAssembly().Location, "Revit.GARRILOR.DocumentationOpen");
                    PushButton documentationButton = settingsPanel.AddItem(documentationButtonData) as PushButton;
                    documentationButton.ToolTip = "Show/Hide Tools and Buttons.";
                    documentationButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.book32);
                    documentationButton.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                    documentationButton.SetContextualHelp(contextHelp);

                    // An extra test button is added only for one domain marker and one exact user
                    // name. The domain test ignores case through ToUpper; the user name test is
                    // case-sensitive.
                    if (System.Environment.UserDomainName.ToUpper().Contains("GARNETRA") == true)
                    {
                        if (System.Environment.UserName == "GARRILOR")
                        {
                            PushButtonData testButtonData = new PushButtonData("TestButton", "Test\nButton", dllAddInPath, "Revit.GARRILOR.UpdateOtherTool2");
                            PushButton testButton = settingsPanel.AddItem(testButtonData) as PushButton;
                            testButton.ToolTip = "Caution: Only press if you know what you are doing.";
                            testButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RFLogo32);
                            testButton.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                            testButton.SetContextualHelp(contextHelp);
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Converts an embedded System.Drawing bitmap into the WPF BitmapSource that the ribbon
        /// image properties take. GetHbitmap allocates a new GDI handle on each call. Deleting it
        /// once the BitmapSource is built stops the many icon loads in CreateGARRILORRibbon from
        /// piling up handles.
        /// </summary>
        private BitmapSource LoadBitmap(System.Drawing.Bitmap source)
        {
            IntPtr hBitmap = source.GetHbitmap();
            // No palette, the full image (Int32Rect.Empty) and default size options keep the
            // source pixels and dimensions as they are.
            BitmapSource bitmap = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
              hBitmap,
              IntPtr.Zero,
              Int32Rect.Empty,
              BitmapSizeOptions.FromEmptyOptions());
            DeleteObject(hBitmap);
            return bitmap;
        }

        /// <summary>
        /// Network-share update route, using file last-write times rather than version numbers. It
        /// reads the share folder from an ini on a server and keeps the local updater no older than
        /// the share's copy. It then starts the updater when the share holds a newer ribbon or
        /// bridge dll. When the server ini is not reachable, it only writes an embedded default ini
        /// locally on machines that already have a FilePaths.ini.
        /// </summary>
        public void CheckRibbonUpdates()
        {
            DateTime locallastwritedate = new DateTime();
            DateTime networklastwritedate = new DateTime();
            string localdllstr = null;
            string networkdllstr = null;
            string appDataPathBase = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            // Per-user bundle folder; its Contents subfolder holds the installed dlls and the
            // local copy of the updater.
            string rfinstalldir = appDataPathBase + "\\Autodesk\\Revit\\Addins\\2018\\ZenvarexToolsForRevit2018.bundle\\";
            string localinstaller = rfinstalldir + "Contents\\UpdateUI2018.exe";
            string networkinstaller = "";
            string iniPath = null;
            // The server ini path depends on the domain name; both choices are UNC paths to shared
            // folders.
            if (System.Environment.UserDomainName.ToUpper() == "GLUMACSH")
            {
                iniPath = "\\\\glumacsrv\\Data\\GARNETRA RESOURCE\\STANDARDS\\Revit\\Tools\\AddIns\\_Installer\\RFToolsShanghai.ini";
            }
            else
            {
                iniPath = "\\\\datasrv.example\\Revit\\Tools\\AddIns\\_Installer\\RFTools.ini";
            }
            if (File.Exists(iniPath))
            {
                try
                {
                    // Keeps a local copy of the server ini, overwriting any older one. Failures
                    // such as a missing target folder are ignored.
                    System.IO.File.Copy(iniPath, "C:\\Revit\\Common\\RFTools.ini", true);
                }
                catch
                {
                }
                System.IO.FileStream fs = new System.IO.FileStream(iniPath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                System.IO.StreamReader r = new System.IO.StreamReader(fs);
                string line;
                string networkpath = "";
                while ((line = r.ReadLine()) != null)
                {
                    // The key is found anywhere in the line, but the value is taken from index 24,
                    // which is the length of the key text. So the value is right only when the key
                    // starts the line. File names are appended straight to networkpath, so the
                    // stored folder must end with a backslash. The loop does not stop at a match,
                    // so the last matching line wins.
                    int linefind = line.IndexOf("[2018AddinsNetworkPath]=");
                    if (linefind == -1)
                    {
                    }
                    else
                    {
                        networkpath = line.Substring(24);
                        networkinstaller = networkpath + "UpdateUI2018.exe";
                    }
                }
                // Closing the reader also closes the FileStream beneath it.
                r.Close();
                // When both installer copies exist, the share copy replaces the local one only if
                // it was written later. When only the share copy exists, it is copied in. If no
                // key was found, networkinstaller is still empty, File.Exists is false and nothing
                // is copied.
                if (File.Exists(localinstaller) && File.Exists(networkinstaller))
                {
                    locallastwritedate = System.IO.File.GetLastWriteTime(localinstaller);
                    networklastwritedate = System.IO.File.GetLastWriteTime(networkinstaller);
                    switch (DateTime.Compare(locallastwritedate, networklastwritedate))
                    {
                        // A negative result means the local file is older; equal or newer dates
                        // leave the local copy alone.
                        case -1:
                            System.IO.File.Copy(networkinstaller, localinstaller, true);
                            break;
                        case 1:
                            break;
                        case 0:
                            break;
                    }
                }
                else
                {
                    if (File.Exists(networkinstaller))
                    {
                        System.IO.File.Copy(networkinstaller, localinstaller, true);
                    }
                }

                // With an updater on hand, the ribbon dll is checked first. A newer share copy
                // starts the updater and ends the method, so the bridge is not checked in that
                // case. GetLastWriteTime returns a fixed early date instead of throwing for a
                // missing local file, so a missing local dll counts as older.
                if (File.Exists(localinstaller))
                {
                    localdllstr = rfinstalldir + "Contents\\2018Ribbon.dll";
                    networkdllstr = networkpath + "2018Ribbon.dll";
                    locallastwritedate = System.IO.File.GetLastWriteTime(localdllstr);
                    if (File.Exists(networkdllstr))
                    {
                        networklastwritedate = System.IO.File.GetLastWriteTime(networkdllstr);
                        switch (DateTime.Compare(locallastwritedate, networklastwritedate))
                        {
                            case -1:
                                // The updater is started without waiting, so Revit goes on closing
                                // while it runs.
                                System.Diagnostics.Process program = new System.Diagnostics.Process();
                                program.StartInfo.FileName = localinstaller;
                                program.Start();
                                return;
                            case 1:
                                break;
                            case 0:
                                break;
                        }
                    }
                    // Same comparison for the bridge dll, reached only when the ribbon dll was not
                    // newer on the share. Here the switch breaks instead of returning, which is
                    // harmless because this is the last step.
                    localdllstr = rfinstalldir + "Contents\\2018Bridge.dll";
                    networkdllstr = networkpath + "2018Bridge.dll";
                    locallastwritedate = System.IO.File.GetLastWriteTime(localdllstr);
                    if (File.Exists(networkdllstr))
                    {
                        networklastwritedate = System.IO.File.GetLastWriteTime(networkdllstr);
                        switch (DateTime.Compare(locallastwritedate, networklastwritedate))
                        {
                            case -1:
                                System.Diagnostics.Process program = new System.Diagnostics.Process();
                                program.StartInfo.FileName = localinstaller;
                                program.Start();
                                break;
                            case 1:
                                break;
                            case 0:
                                break;
                        }
                    }
                }
            }
            else
            {
                // Fallback when the server ini cannot be seen. A machine that already has
                // FilePaths.ini in the local common folder gets the embedded ini resource written
                // beside it, replacing any existing copy.
                string filePathsIniPath = "C:\\Revit\\Common\\FilePaths.ini";
                if (File.Exists(filePathsIniPath))
                {
                    System.IO.File.WriteAllText("C:\\Revit\\Common\\RFTools.ini", Ribbon.Properties.Resources.RFTools);
                }
            }
        }

        /// <summary>
        /// Returns the file-name part of a path, but only for a file that exists; otherwise it
        /// returns an empty string. Only backslash counts as a separator. A null path throws from
        /// Trim. Example: an existing C:\a\b.txt gives b.txt, and a missing one gives an empty
        /// string.
        /// </summary>
        public static string ExtractFilename(string filepath)
        {
            // A path ending in a backslash names a folder, so the method returns empty without
            // touching the disk.
            if (filepath.Trim().EndsWith("\\"))
                return string.Empty;
            int i = filepath.LastIndexOf('\\');
            // A bare name is looked up in the current directory and returned unchanged when a file
            // with that name exists there.
            if (i == -1)
            {
                if (System.IO.File.Exists(System.Environment.CurrentDirectory + System.IO.Path.DirectorySeparatorChar + filepath))
                    return filepath;
                else
                    return string.Empty;
            }
            else
            {
                // Substring(i + 1) drops everything up to and including the last backslash.
                if (System.IO.File.Exists(filepath))
                    return filepath.Substring(i + 1);
                else
                    return string.Empty;
            }
        }

        /// <summary>
        /// Returns the text after '[ParameterName]=' on the first line that contains it. It returns
        /// an empty string when the file is missing or no line matches, and callers throughout this
        /// class treat that empty string as "not set". Key matching is case-sensitive
        /// (CompareMethod.Binary).
        /// </summary>
        public static string ReadValueFromIni(string ParameterName, string INIPathToRead)
        {
            string value = "";

            // Dir returns an empty string when no file matches the path with normal attributes,
            // which makes it the existence test here.
            if (!string.IsNullOrEmpty(Microsoft.VisualBasic.FileSystem.Dir(INIPathToRead, Microsoft.VisualBasic.FileAttribute.Normal)))
            {
                List<string> settings = new List<string>();
                string[] iniLines = System.IO.File.ReadAllLines(INIPathToRead);
                settings.AddRange(iniLines);
                // Clearing blanks only the array; the lines stay in the settings list.
                Array.Clear(iniLines, 0, iniLines.Length);
                int i = 0;
                while (!(i > settings.Count - 1))
                {
                    if (Microsoft.VisualBasic.Strings.InStr(settings[i], "[" + ParameterName + "]=", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                    {
                        // Mid is 1-based, and the key text '[' + name + ']=' is Len(name) + 3
                        // characters long, so starting at Len(name) + 4 returns everything after
                        // the equals sign. Example: ToolBarName has 11 characters, so on the line
                        // [ToolBarName]=Tools, Mid starts at position 15 and returns Tools. The
                        // offset counts from the line start, so the key must begin the line.
                        value = Microsoft.VisualBasic.Strings.Mid(settings[i], Microsoft.VisualBasic.Strings.Len(ParameterName) + 4);
                        break;
                    }
                    i += 1;
                }
            }
            return value;
        }

        /// <summary>
        /// Sets ParameterName to ValueToWrite. It replaces the first line that contains the key, or
        /// appends a new line when none does, and creates the file holding just that line when it
        /// does not exist. Matching here ignores case (CompareMethod.Text), unlike
        /// ReadValueFromIni. Both paths return true; I/O failures come out as exceptions.
        /// </summary>
        public static bool WriteorCreateValueAndIni(string IniFilePath, string ParameterName, string ValueToWrite)
        {
            string[] iniLines = null;
            List<string> settings = new List<string>();
            if (File.Exists(IniFilePath))
            {
                iniLines = System.IO.File.ReadAllLines(IniFilePath);
                settings.AddRange(iniLines);
                Array.Clear(iniLines, 0, iniLines.Length);
                int i = 0;
                int FindInHolding = -1;
                while (!(i > settings.Count - 1))
                {
                    if (Microsoft.VisualBasic.Strings.InStr(settings[i], "[" + ParameterName + "]=", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                    {
                        FindInHolding = i;
                        break;
                    }
                    i += 1;
                }
                if (FindInHolding == -1)
                {
                    // Inserting at Count appends the new key as the last line.
                    settings.Insert(settings.Count, "[" + ParameterName + "]=" + ValueToWrite);
                }
                else
                {
                    // The whole line is replaced, so any other text on it is lost.
                    settings[FindInHolding] = "[" + ParameterName + "]=" + ValueToWrite;
                }
                iniLines = settings.ToArray();
                // The whole file is rewritten as UTF-16 (Encoding.Unicode) whatever encoding it
                // had before, and all other lines are kept in order.
                System.IO.File.WriteAllLines(IniFilePath, iniLines, Encoding.Unicode);
                return true;
            }
            else
            {
                // A missing file is created with this single key line, in the same UTF-16
                // encoding.
                settings.Add("[" + ParameterName + "]=" + ValueToWrite);
                iniLines = settings.ToArray();
                System.IO.File.WriteAllLines(IniFilePath, iniLines, Encoding.Unicode);
                return true;
            }
        }

    }

}
