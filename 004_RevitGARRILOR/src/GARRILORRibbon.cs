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
    [TransactionAttribute(TransactionMode.Manual)]
    [RegenerationAttribute(RegenerationOption.Manual)]
    [JournalingAttribute(JournalingMode.NoCommandData)]

    public class GARRILORRibbon : IExternalApplication
    {
        private static string UserAppDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        private static string AppDataPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        private static string MyDocsPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);

        private const string VersionYear = "2018";

        [DllImport("user32.dll")]
        private static extern IntPtr GetForegroundWindow();

        [DllImport("user32.dll")]
        private static extern int GetWindowText(IntPtr hWnd, StringBuilder text, int count);

        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        private string GetActiveWindowTitle()
        {
            const int nChars = 256;
            IntPtr handle = IntPtr.Zero;
            StringBuilder sb = new StringBuilder(nChars);
            handle = GetForegroundWindow();

            if (GetWindowText(handle, sb, nChars) > 0)
            {
                return sb.ToString();
            }
            return null;
        }

        public Autodesk.Revit.UI.Result OnStartup(Autodesk.Revit.UI.UIControlledApplication application)
        {
            try
            {
                string installmanagerpath = AppDataPath + "\\Autodesk\\ApplicationPlugins\\ZenvaRexToolsInstallManager2018.bundle\\ZenvaRexToolsInstallManager2018.addin";
                string installsettingspath = MyDocsPath + "\\RFTools Files\\RFSettings.ini";
                if (!File.Exists(installmanagerpath) && GARRILORRibbon.ReadValueFromIni("CreatedByInstallManager2018", installsettingspath) == "True")
                {
                    try
                    {
                        File.Delete(installsettingspath);
                        string installmanagerpath2 = UserAppDataPath + "\\Autodesk\\Revit\\Addins\\2018\\ZenvarexToolsForRevit2018.addin";
                        File.Delete(installmanagerpath2);
                    }
                    catch (Exception) { }
                }
                else
                {
                    CreateGARRILORRibbon(application);
                }
                return Autodesk.Revit.UI.Result.Succeeded;
            }

            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show(e.ToString(), "Ribbon");
                return Autodesk.Revit.UI.Result.Failed;
            }
        }

        public Autodesk.Revit.UI.Result OnShutdown(Autodesk.Revit.UI.UIControlledApplication application)
        {
            int _overwriteAction = 1;

            if (System.Environment.UserDomainName.ToUpper().Contains("GARNETRA2") == true)
            {
                CheckRibbonUpdates();
            }
            else
            {
                string docpath = null;
                docpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                string netupdateversion = null;
                string netaddinsversion = null;
                string netbridgeversion = null;
                string netformgraphversion = null;
                string netribbonversion = null;
                string webupdates2014ini = null;
                string webupdates2015ini = null;
                string webupdates2016ini = null;
                string webupdates2017ini = null;
                string webupdates2018ini = null;
                string fn = null;
                fn = docpath + "\\RFTools Files\\Updates\\";
                Directory.CreateDirectory(fn);
                string fp = null;
                fp = fn + "Updates2018.ini";
                if (File.Exists(fp))
                {
                    netupdateversion = GARRILORRibbon.ReadValueFromIni("2018ParameterXfmr", fp);
                    netaddinsversion = GARRILORRibbon.ReadValueFromIni("2018AddIns", fp);
                    netbridgeversion = GARRILORRibbon.ReadValueFromIni("2018Bridge", fp);
                    netformgraphversion = GARRILORRibbon.ReadValueFromIni("2018FormGraph", fp);
                    netribbonversion = GARRILORRibbon.ReadValueFromIni("2018Ribbon", fp);
                }
                else
                {
                    FileRoutines.CreateNewUpdateIni();
                    netupdateversion = GARRILORRibbon.ReadValueFromIni("2018ParameterXfmr", fp);
                    netaddinsversion = GARRILORRibbon.ReadValueFromIni("2018AddIns", fp);
                    netbridgeversion = GARRILORRibbon.ReadValueFromIni("2018Bridge", fp);
                    netformgraphversion = GARRILORRibbon.ReadValueFromIni("2018FormGraph", fp);
                    netribbonversion = GARRILORRibbon.ReadValueFromIni("2018Ribbon", fp);
                }

                string fwp = null;
                fwp = fn + "WebUpdates2018.ini";
                try
                {
                    System.Net.WebClient myWebClient = new System.Net.WebClient();
                    myWebClient.Proxy = System.Net.WebRequest.DefaultWebProxy;
                    myWebClient.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials;
                    myWebClient.DownloadFile("https://www.zenvarexprojects.com/updates/WebUpdates2018.ini", fwp);
                }
                catch (Exception) { }
                string webtempcodeupdatestr = "Temp";
                if (File.Exists(fwp))
                {
                    webupdates2014ini = GARRILORRibbon.ReadValueFromIni("2018ParameterXfmr", fwp);
                    webupdates2015ini = GARRILORRibbon.ReadValueFromIni("2018AddIns", fwp);
                    webupdates2016ini = GARRILORRibbon.ReadValueFromIni("2018Bridge", fwp);
                    webupdates2017ini = GARRILORRibbon.ReadValueFromIni("2018FormGraph", fwp);
                    webupdates2018ini = GARRILORRibbon.ReadValueFromIni("2018Ribbon", fwp);
                    webtempcodeupdatestr = webupdates2014ini + webupdates2015ini + webupdates2016ini + webupdates2017ini + webupdates2018ini;
                }
                else
                {
                    webupdates2014ini = "2.0.0.10";
                    webupdates2015ini = "2.0.0.10";
                    webupdates2016ini = "2.0.0.03";
                    webupdates2017ini = "1.0.0.00";
                    webupdates2018ini = "2.0.0.03";
                }

                ////User does not want updates offered check desire to check again for new updates in case data got corrupted 

                string sfp = null;
                sfp = docpath + "\\RFTools Files\\RFSettings.ini";
                string settingsRetrieval = null;
                settingsRetrieval = GARRILORRibbon.ReadValueFromIni("2018UpdateVersionToSkip", sfp);
                if (webtempcodeupdatestr == settingsRetrieval)
                {
                    ////skip update as they do not want to do it again
                    return Autodesk.Revit.UI.Result.Succeeded;
                }

                string[] revfilesneedingupdatestr = null;
                Array.Resize(ref revfilesneedingupdatestr, 1);
                int updatescount2 = 0;

                updatescount2 = 0;
                //If new IPN file has a later version than the installed IPN file queue IPN file for updates and iterate
                if (FileRoutines.CompareVersions(webupdates2014ini, netupdateversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount2 + 1);
                    revfilesneedingupdatestr[updatescount2] = "2018ParameterXfmr.dll";
                    updatescount2++;
                }
                if (FileRoutines.CompareVersions(webupdates2015ini, netaddinsversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount2 + 1);
                    revfilesneedingupdatestr[updatescount2] = "2018AddIns.dll";
                    updatescount2++;
                }
                if (FileRoutines.CompareVersions(webupdates2016ini, netbridgeversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount2 + 1);
                    revfilesneedingupdatestr[updatescount2] = "2018Bridge.dll";
                    updatescount2++;
                }
                if (FileRoutines.CompareVersions(webupdates2017ini, netformgraphversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount2 + 1);
                    revfilesneedingupdatestr[updatescount2] = "2018FormGraph.dll";
                    updatescount2++;
                }

                //If new Ribbon file has a later version than the installed Ribbon file queue Ribbon file for updates 
                bool shouldReloadRibbon = false;
                if (FileRoutines.CompareVersions(webupdates2018ini, netribbonversion) > 0)
                {
                    Array.Resize(ref revfilesneedingupdatestr, updatescount2 + 1);
                    revfilesneedingupdatestr[updatescount2] = "2018Ribbon.dll";
                    updatescount2++;
                    shouldReloadRibbon = true;
                }

                //If array has no files needing updates end sub
                if (updatescount2 == 0)
                {
                }
                else
                {
                    System.Windows.Forms.DialogResult dialogResult44 = System.Windows.Forms.MessageBox.Show("New features for ZenvaRex Tools for Revit are now available.  Would you like to update now?\n\nRelease notes are available using the documentation button or on www.zenvarexprojects.com", "RF Tools Update", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question,
                    System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    if (dialogResult44 == System.Windows.Forms.DialogResult.Yes)
                    {
                        try
                        {
                            ////write updater .exe to the RF Tools Files updates folder
                            string localDir = fn;
                            string localInstaller = localDir + "2018RFToolsWebUpdtr.exe";
                            if (localInstaller.Contains("C:") == true)  //harddrive installation, write locally
                            {
                                try
                                {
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
                                    localInstaller = localDir + "2018RFToolsWebUpdtr.exe";
                                    System.IO.File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
                                }
                            }

                            ////End CopyInstallerFiles

                            ////force updates close run installer
                            string originalSessionFilePath = System.Reflection.Assembly.GetExecutingAssembly().Location.Replace("2018Ribbon.dll", "2018Ribbon.dll");
                            bool originalSessionFileLocked = false;

                            ////start update process
                            System.Diagnostics.ProcessStartInfo startInfo = new System.Diagnostics.ProcessStartInfo();
                            startInfo.UseShellExecute = true;
                            startInfo.FileName = localInstaller;
                            if (originalSessionFileLocked == false)  //false when file is not locked
                            {
                                try
                                {
                                    System.Diagnostics.Process.Start(startInfo);
                                }
                                catch (Exception)
                                {
                                    startInfo.Verb = "";
                                    System.Diagnostics.Process.Start(startInfo);
                                }
                            }
                        }
                        catch (Exception exe)
                        {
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
                        System.Windows.Forms.DialogResult dialogResult664 = System.Windows.Forms.MessageBox.Show("Would you like to skip this update?  You will not be reminded until a newer version is available.", "RF Tools Update", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question,
                        System.Windows.Forms.MessageBoxDefaultButton.Button1);
                        if (dialogResult664 == System.Windows.Forms.DialogResult.Yes)
                        {
                            FileRoutines.WriteorCreateValueAndIni(sfp, "2018UpdateVersionToSkip", webtempcodeupdatestr);
                            System.Windows.Forms.MessageBox.Show("Skipped.  Use the Get Updates button at any time to manually update.  You can also download the latest .exe installer from www.zenvarexprojects.com to receive the latest features.", "RF Tools Update Skipped");
                        }
                    }
                }
                //End CheckforUpdates
            }
            return Autodesk.Revit.UI.Result.Succeeded;
        }

        private void CreateGARRILORRibbon(UIControlledApplication application)
        {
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
                bool HelpCompiledFile = false;

                GarnetraCustomTabs = false;
                HelpCompiledFile = true;

                string settingsIniFullName = null;
                string docpath = null;
                docpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                string RFToolsFilesPath = null;
                RFToolsFilesPath = docpath + "\\RFTools Files\\";

                try
                {
                    Directory.CreateDirectory(RFToolsFilesPath);
                }
                catch (Exception)
                {
                }

                settingsIniFullName = RFToolsFilesPath + "RFSettings.ini";

                //check if using custom settings
                if (GARRILORRibbon.ReadValueFromIni("UseNetworkSettings", settingsIniFullName).ToLower() == "true")
                {
                    settingsIniFullName = GARRILORRibbon.ReadValueFromIni("NetworkSettingsFilePath", settingsIniFullName);
                }
                string toolbarNameStr = GARRILORRibbon.ReadValueFromIni("ToolBarName", settingsIniFullName);
                if (string.IsNullOrEmpty(toolbarNameStr))
                {
                    toolbarNameStr = "RF Tools";
                }

                //Read RF Tools Settings File
                bool showParameterTransformer;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_ParameterTransformer", settingsIniFullName).ToLower() == "false")
                {
                    showParameterTransformer = false;
                }
                else
                {
                    showParameterTransformer = true;
                }

                bool showSectionBox;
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

                bool showGetUpdatesButton;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_GetUpdates", settingsIniFullName).ToLower() == "false")
                {
                    showGetUpdatesButton = false;
                }
                else
                {
                    showGetUpdatesButton = true;
                }

                bool showLicensingButton;
                if (GARRILORRibbon.ReadValueFromIni("ShowButton_Licensing", settingsIniFullName).ToLower() == "false")
                {
                    showLicensingButton = false;
                }
                else
                {
                    showLicensingButton = true;
                }

                string dllAddInPath = System.Reflection.Assembly.GetExecutingAssembly().Location.Replace("2018Ribbon.dll", "2018Bridge.dll");

                if (GarnetraCustomTabs == true)
                {
                    toolbarNameStr = "GARNETRA";
                }
                else
                {
                    //use updated bridge library if one has been downloaded
                    docpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    string updatedBridgePath = null;
                    updatedBridgePath = docpath + "\\RFTools Files\\Updates\\2018UpdatedLibraries\\2018Bridge.dll";
                    if (File.Exists(updatedBridgePath))
                    {
                        dllAddInPath = updatedBridgePath;
                    }
                }

                application.CreateRibbonTab(toolbarNameStr);

                //create shared ribbon panel
                string sharedPanelName = null;
                sharedPanelName = "Shared Tools";
                RibbonPanel sharedPanel = null;
                if (showRayCastTools | showZoomSelection | showOpenCADLink | showOpenProjectFolderTool | showDraftXLTool | showParameterLinker | showSchedulerTool | showSectionBox | showParameterTransformer | showElementTagTool | showProjectSetup | showExportRVTNWCTool)
                {
                    sharedPanel = application.CreateRibbonPanel(toolbarNameStr, sharedPanelName);
                }

                if (showParameterTransformer)
                {
                    //Model Manager/Parameter Transformer
                    PushButtonData pmButtonData = new PushButtonData("ParameterTransformer", "Model Manager\n/Parameter Transformer", dllAddInPath, "Revit.GARRILOR.Updateparametermodifier");
                    PushButton pmButton = sharedPanel.AddItem(pmButtonData) as PushButton;
                    pmButton.ToolTip = "Export and import data to/from Excel. Advanced filtering of elements based on parameter or property values.  Modify parameter data of multiple families and categories simultaneously.";
                    pmButton.Image = LoadBitmap(Ribbon.Properties.Resources.ParameterTransformer16);
                    pmButton.LargeImage = LoadBitmap(Ribbon.Properties.Resources.ParameterTransformer32);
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
                    PulldownButtonData pullButtonData1 = new PulldownButtonData("3DViews", "3D Sections");
                    pullButtonData1.ToolTip = "Create custom 3D section boxes for coordination";
                    pullButtonData1.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    pullButtonData1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    if (HelpCompiledFile == true)
                        pullButtonData1.SetContextualHelp(contextHelp);
                    PulldownButton pullButton1 = sharedPanel.AddItem(pullButtonData1) as PulldownButton;

                    PushButton pushButton1 = pullButton1.AddPushButton(new PushButtonData("3DBox", "Draw Box", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsDrawBox"));
                    pushButton1.ToolTip = "Draw a rectangle to create a 3D Section Box of your selection";
                    pushButton1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    pushButton1.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    if (HelpCompiledFile == true)
                        pushButton1.SetContextualHelp(contextHelp);

                    PushButton pushButton1B = pullButton1.AddPushButton(new PushButtonData("3DBoxShowCutPlane", "Draw Box (Show Cut Plane)", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsDrawBoxShowCutPlane"));
                    pushButton1B.ToolTip = "Draw a rectangle to create a 3D Section Box of your selection based on the current view range.  Show the cut plane of the current view range.";
                    pushButton1B.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    pushButton1B.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    if (HelpCompiledFile == true)
                        pushButton1B.SetContextualHelp(contextHelp);

                    PushButton pushButton2 = pullButton1.AddPushButton(new PushButtonData("SelectedItems", "Selected Items", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsSelectedItems"));
                    pushButton2.ToolTip = "Create a 3D Section Box around your selected items";
                    pushButton2.LargeImage = LoadBitmap(Ribbon.Properties.Resources.SectionBox32);
                    pushButton2.Image = LoadBitmap(Ribbon.Properties.Resources.SectionBox16);
                    if (HelpCompiledFile == true)
                        pushButton2.SetContextualHelp(contextHelp);

                    PushButton pushButton3 = pullButton1.AddPushButton(new PushButtonData("3DLevelOnly", "Current Level", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsLevelOnly"));
                    pushButton3.ToolTip = "Create a new 3D View for the current level";
                    pushButton3.LargeImage = LoadBitmap(Ribbon.Properties.Resources.FloorPlan3D32);
                    pushButton3.Image = LoadBitmap(Ribbon.Properties.Resources.FloorPlan3D16);
                    if (HelpCompiledFile == true)
                        pushButton3.SetContextualHelp(contextHelp);

                    PushButton pushButton4 = pullButton1.AddPushButton(new PushButtonData("3DCeiling", "Current Level Ceiling", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViewsCeiling"));
                    pushButton4.ToolTip = "Create a new 3D View for the ceiling space of the current level (Use tool in 3D view or other non-plan view to create for all levels)";
                    pushButton4.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CeilingSlice32);
                    pushButton4.Image = LoadBitmap(Ribbon.Properties.Resources.CeilingSlice16);
                    if (HelpCompiledFile == true)
                        pushButton4.SetContextualHelp(contextHelp);

                    PushButton pushButton5 = pullButton1.AddPushButton(new PushButtonData("3DLevels", "All Levels", dllAddInPath, "Revit.GARRILOR.UpdateCreate3DViews"));
                    pushButton5.ToolTip = "Create a new 3D View for each level in the project";
                    pushButton5.LargeImage = LoadBitmap(Ribbon.Properties.Resources.LevelSlice32);
                    pushButton5.Image = LoadBitmap(Ribbon.Properties.Resources.LevelSlice16);
                    if (HelpCompiledFile == true)
                        pushButton5.SetContextualHelp(contextHelp);
                }

                if (showSchedulerTool)
                {
                    //Parameter Scheduler
                    PushButtonData psButtonData = new PushButtonData("ParamScheduler", "Parameter\nScheduler", dllAddInPath, "Revit.GARRILOR.UpdateFamilyParamScheduler2");
                    psButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.ParameterScheduler16);
                    psButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.ParameterScheduler32);
                    psButtonData.ToolTip = "Import, export, and transfer Shared Parameters between projects, families, and Shared Parameter Files.";
                    if (HelpCompiledFile == true)
                        psButtonData.SetContextualHelp(contextHelp);
                    PushButton psButton = sharedPanel.AddItem(psButtonData) as PushButton;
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
                    PushButton uvsButton = sharedPanel.AddItem(uvsButtonData) as PushButton;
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
                    PushButton plButton = sharedPanel.AddItem(plButtonData) as PushButton;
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
                    PushButton dxlButton = sharedPanel.AddItem(dxlButtonData) as PushButton;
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
                    PushButton etButton = sharedPanel.AddItem(etButtonData) as PushButton;
                }

                if (showOpenProjectFolderTool)
                {
                    //OpenProjectFolder 
                    PushButtonData openprojectfolederButtonData = new PushButtonData("OpenProjectFolder", "Project\nFolder", dllAddInPath, "Revit.GARRILOR.UpdateOpenProjectFolder");
                    openprojectfolederButtonData.ToolTip = "Open Project Folder";
                    openprojectfolederButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.folder16);
                    openprojectfolederButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.folder32);
                    if (HelpCompiledFile == true)
                        openprojectfolederButtonData.SetContextualHelp(contextHelp);
                    PushButton openprojectfolederButton = sharedPanel.AddItem(openprojectfolederButtonData) as PushButton;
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
                    PushButton exportButton = sharedPanel.AddItem(exportButtonData) as PushButton;
                }

                if (showRayCastTools | showZoomSelection | showOpenCADLink)
                {
                    //ray cast tools
                    PulldownButtonData rayCastPullButtonData = new PulldownButtonData("RayCastTools", "Ray Cast Tools");
                    rayCastPullButtonData.ToolTip = "Cast vector rays to find closest geometry for moving or hosting.";
                    rayCastPullButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceCreator16);
                    rayCastPullButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceCreator32);
                    if (HelpCompiledFile == true)
                        rayCastPullButtonData.SetContextualHelp(contextHelp);

                    PushButtonData zoomSelectPushButtonData = new PushButtonData("ZoomSelection", "Zoom Selection", dllAddInPath, "Revit.GARRILOR.UpdateShowSelection");
                    zoomSelectPushButtonData.ToolTip = "Zoom to fit around current selected elements";
                    zoomSelectPushButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.magnify16);
                    zoomSelectPushButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.magnify32);
                    if (HelpCompiledFile == true)
                        zoomSelectPushButtonData.SetContextualHelp(contextHelp);

                    PushButtonData openCADLinkPushButtonData = new PushButtonData("OpenCADLink", "Open CAD Link", dllAddInPath, "Revit.GARRILOR.UpdateOpenSelectedLink");
                    openCADLinkPushButtonData.ToolTip = "Open selected linked CAD file for editing.";

                    openCADLinkPushButtonData.LargeImage = LoadBitmap(Ribbon.Properties.Resources.LinkCAD32);
                    openCADLinkPushButtonData.Image = LoadBitmap(Ribbon.Properties.Resources.LinkCAD16);
                    if (HelpCompiledFile == true)
                        openCADLinkPushButtonData.SetContextualHelp(contextHelp);

                    PulldownButton rayCastPullButton = null;

                    //create ray cast items determine if all stacked or not
                    if (showRayCastTools == true && showZoomSelection == true && showOpenCADLink == true)
                    {
                        //stack all items
                        IList<RibbonItem> itemsStacked1A = sharedPanel.AddStackedItems(rayCastPullButtonData, zoomSelectPushButtonData, openCADLinkPushButtonData);
                        rayCastPullButton = itemsStacked1A[0] as PulldownButton;
                        PushButton zoomSelectPushButton = itemsStacked1A[1] as PushButton;
                        PushButton openCADLinkPushButton = itemsStacked1A[2] as PushButton;
                    }
                    else if (showRayCastTools == true && showZoomSelection == true & showOpenCADLink == false)
                    {
                        //stack two items
                        IList<RibbonItem> itemsStacked1A = sharedPanel.AddStackedItems(rayCastPullButtonData, zoomSelectPushButtonData);
                        rayCastPullButton = itemsStacked1A[0] as PulldownButton;
                        PushButton zoomSelectPushButton = itemsStacked1A[1] as PushButton;
                    }
                    else if (showRayCastTools == true && showZoomSelection == false && showOpenCADLink == false)
                    {
                        //single item only
                        rayCastPullButton = sharedPanel.AddItem(rayCastPullButtonData) as PulldownButton;
                    }
                    else if (showRayCastTools == true && showZoomSelection == false && showOpenCADLink == true)
                    {
                        //stack two items
                        IList<RibbonItem> itemsStacked1A = sharedPanel.AddStackedItems(rayCastPullButtonData, openCADLinkPushButtonData);
                        rayCastPullButton = itemsStacked1A[0] as PulldownButton;
                        PushButton openCADLinkPushButton = itemsStacked1A[1] as PushButton;
                    }
                    else if (showRayCastTools == false && showZoomSelection == true && showOpenCADLink == true)
                    {
                        //stack two items
                        IList<RibbonItem> itemsStacked1A = sharedPanel.AddStackedItems(zoomSelectPushButtonData, openCADLinkPushButtonData);
                        PushButton zoomSelectPushButton = itemsStacked1A[0] as PushButton;
                        PushButton openCADLinkPushButton = itemsStacked1A[1] as PushButton;
                    }
                    else if (showRayCastTools == false && showZoomSelection == true && showOpenCADLink == false)
                    {
                        //single item only
                        PushButton zoomSelectPushButton = sharedPanel.AddItem(zoomSelectPushButtonData) as PushButton;
                    }
                    else if (showRayCastTools == false && showZoomSelection == false && showOpenCADLink == true)
                    {
                        //single item only
                        PushButton openCADLinkPushButton = sharedPanel.AddItem(openCADLinkPushButtonData) as PushButton;
                    }
                    else
                    {
                        //no items are to be shown, panel will not show up due to no buttons
                    }

                    if (showRayCastTools)
                    {
                        PushButton move1A1 = rayCastPullButton.AddPushButton(new PushButtonData("RayCastMoveDown", "Ray Cast Move - Down", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceMoveDown"));
                        move1A1.ToolTip = "Move element down to nearest surface (e.g. Roof or Site Topography).  Note: Some constraints or family editor templates used may prevent elements from moving.";
                        move1A1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveDown32red);
                        move1A1.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveDown16red);
                        if (HelpCompiledFile == true)
                            move1A1.SetContextualHelp(contextHelp);

                        PushButton move1A2 = rayCastPullButton.AddPushButton(new PushButtonData("RayCasteMoveUp", "Ray Cast Move - Up", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceMoveUp"));
                        move1A2.ToolTip = "Move element up to nearest surface (e.g. Ceiling or Floor).  Note: Some constraints or family editor templates used may prevent elements from moving.";
                        move1A2.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveUp32red);
                        move1A2.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveUp16red);
                        if (HelpCompiledFile == true)
                            move1A2.SetContextualHelp(contextHelp);

                        PushButton move1B = rayCastPullButton.AddPushButton(new PushButtonData("RayCastMoveToClosestWall", "Ray Cast Move - Closest Wall", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceMoveToClosestWall"));
                        move1B.ToolTip = "Move element to nearest wall.";
                        move1B.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveLeftRight32);
                        move1B.Image = LoadBitmap(Ribbon.Properties.Resources.RaytraceMoveLeftRight16);
                        if (HelpCompiledFile == true)
                            move1B.SetContextualHelp(contextHelp);

                        PushButton move1C = rayCastPullButton.AddPushButton(new PushButtonData("RayCastElementCopy", "Ray Cast Element Copy: Windows", dllAddInPath, "Revit.GARRILOR.UpdateRaytraceCopyWindows"));
                        move1C.ToolTip = "Energy Modeling Tool: Copy windows from linked model to walls in current model.";
                        move1C.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CopyWindows32);
                        move1C.Image = LoadBitmap(Ribbon.Properties.Resources.CopyWindows16);
                        if (HelpCompiledFile == true)
                            move1C.SetContextualHelp(contextHelp);
                    }
                }

                //create new ribbon panel
                string sharedPanel2Name = null;
                sharedPanel2Name = "MEP Tools";
                RibbonPanel sharedPanel2 = null;
                if (showCircuitTools | showFreeMove | showSpaceZoneTools)
                {
                    sharedPanel2 = application.CreateRibbonPanel(toolbarNameStr, sharedPanel2Name);
                }

                if (showCircuitTools | showFreeMove | showSpaceZoneTools)
                {
                    //Circuiting Tools
                    PulldownButtonData partr2 = new PulldownButtonData("Circuiting", "Circuiting");
                    partr2.ToolTip = "Circuiting Tools";
                    partr2.Image = LoadBitmap(Ribbon.Properties.Resources.CktMove16);
                    partr2.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CktMove32);
                    if (HelpCompiledFile == true)
                        partr2.SetContextualHelp(contextHelp);

                    PushButtonData fmttr2 = new PushButtonData("FreeMove", "Free Move", dllAddInPath, "Revit.GARRILOR.UpdateFreeMove");
                    fmttr2.ToolTip = "Move elements freely without losing circuit information.  NOTE: Certain constraints set within the family editor may prevent some types of elements from being moved away from their host.";
                    fmttr2.Image = LoadBitmap(Ribbon.Properties.Resources.move16);
                    fmttr2.LargeImage = LoadBitmap(Ribbon.Properties.Resources.move32);
                    if (HelpCompiledFile == true)
                        fmttr2.SetContextualHelp(contextHelp);

                    PushButtonData szonetr2 = new PushButtonData("SpaceAndZoneTools", "Space And Zone Tools", dllAddInPath, "Revit.GARRILOR.UpdateSpaceAndZoneTools");
                    szonetr2.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                    szonetr2.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RFLogo32);
                    szonetr2.ToolTip = "Tools for creating and naming spaces and zones.";
                    if (HelpCompiledFile == true)
                        szonetr2.SetContextualHelp(contextHelp);

                    PulldownButton partoggle2 = null;
                    if (showCircuitTools == true && showFreeMove == true && showSpaceZoneTools == true)
                    {
                        IList<RibbonItem> itemsStacked3 = sharedPanel2.AddStackedItems(partr2, fmttr2, szonetr2);
                        partoggle2 = itemsStacked3[0] as PulldownButton;
                    }
                    else if (showCircuitTools == true && showFreeMove == true && showSpaceZoneTools == false)
                    {
                        IList<RibbonItem> itemsStacked3 = sharedPanel2.AddStackedItems(partr2, fmttr2);
                        partoggle2 = itemsStacked3[0] as PulldownButton;
                    }
                    else if (showCircuitTools == true && showFreeMove == false && showSpaceZoneTools == false)
                    {
                        partoggle2 = sharedPanel2.AddItem(partr2) as PulldownButton;
                    }
                    else if (showCircuitTools == true && showFreeMove == false && showSpaceZoneTools == true)
                    {
                        IList<RibbonItem> itemsStacked3 = sharedPanel2.AddStackedItems(partr2, szonetr2);
                        partoggle2 = itemsStacked3[0] as PulldownButton;
                    }
                    else if (showCircuitTools == false && showFreeMove == true && showSpaceZoneTools == true)
                    {
                        IList<RibbonItem> itemsStacked3 = sharedPanel2.AddStackedItems(fmttr2, szonetr2);
                    }
                    else if (showCircuitTools == false && showFreeMove == true && showSpaceZoneTools == false)
                    {
                        PushButton fmttoggle6 = sharedPanel2.AddItem(fmttr2) as PushButton;
                    }
                    else if (showCircuitTools == false && showFreeMove == false && showSpaceZoneTools == true)
                    {
                        PushButton szonetoggle6 = sharedPanel2.AddItem(szonetr2) as PushButton;
                    }
                    else
                    {

                    }

                    if (showCircuitTools == true)
                    {
                        PushButton partog6 = partoggle2.AddPushButton(new PushButtonData("RemoveFromCkt", "Remove From Circuit", dllAddInPath, "Revit.GARRILOR.UpdateRemoveFromCkt"));
                        partog6.ToolTip = "Remove selected elements from circuits";
                        partog6.Image = LoadBitmap(Ribbon.Properties.Resources.Disconnect16);
                        partog6.LargeImage = LoadBitmap(Ribbon.Properties.Resources.Disconnect32);
                        if (HelpCompiledFile == true)
                            partog6.SetContextualHelp(contextHelp);

                        PushButton mrgtoggle6 = partoggle2.AddPushButton(new PushButtonData("MergeCkts", "Merge/Move Circuits", dllAddInPath, "Revit.GARRILOR.UpdateMergeCkts"));
                        mrgtoggle6.ToolTip = "Merge selected circuits or move all circuits to a new panel";
                        mrgtoggle6.Image = LoadBitmap(Ribbon.Properties.Resources.CktMove16);
                        mrgtoggle6.LargeImage = LoadBitmap(Ribbon.Properties.Resources.CktMove32);
                        if (HelpCompiledFile == true)
                            mrgtoggle6.SetContextualHelp(contextHelp);

                        PushButton cktRenameRatingToggle = partoggle2.AddPushButton(new PushButtonData("CktNameAndRating", "SPARE Rating/Rename", dllAddInPath, "Revit.GARRILOR.UpdateCktNameAndRating"));
                        cktRenameRatingToggle.ToolTip = "Capitalize SPARE and SPACE names in schedules and set default breaker rating to 20A.";
                        cktRenameRatingToggle.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                        cktRenameRatingToggle.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RFLogo32);
                        if (HelpCompiledFile == true)
                            cktRenameRatingToggle.SetContextualHelp(contextHelp);

                        PushButton cktHomeRunCreatorToggle = partoggle2.AddPushButton(new PushButtonData("CreateHomeRuns", "Create Home Runs", dllAddInPath, "Revit.GARRILOR.UpdateHomeRunCreator"));
                        cktHomeRunCreatorToggle.ToolTip = "Create a home run for each circuit in the view.";
                        cktHomeRunCreatorToggle.Image = LoadBitmap(Ribbon.Properties.Resources.HomeRunCreate16);
                        cktHomeRunCreatorToggle.LargeImage = LoadBitmap(Ribbon.Properties.Resources.HomeRunCreate32);
                        if (HelpCompiledFile == true)
                            cktHomeRunCreatorToggle.SetContextualHelp(contextHelp);

                    }
                }

                if (HelpCompiledFile == true)
                {
                    string settingsPanelName = "Settings";
                    RibbonPanel settingsPanel = application.CreateRibbonPanel(toolbarNameStr, settingsPanelName);

                    //settings tab 
                    if (showGetUpdatesButton)
                    {
                        //Updates
                        PushButtonData tbuds1 = new PushButtonData("Updates", "Get Updates", System.Reflection.Assembly.GetExecutingAssembly().Location, "Revit.GARRILOR.ManualUpdatesCheck");
                        PushButton tbud1 = settingsPanel.AddItem(tbuds1) as PushButton;
                        tbud1.ToolTip = "Check for updates.";
                        tbud1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RF_Download32);
                        tbud1.Image = LoadBitmap(Ribbon.Properties.Resources.RF_Download16);
                        tbud1.SetContextualHelp(contextHelp);
                    }

                    //Customize Toolbar
                    PushButtonData tbbc1 = new PushButtonData("Customize", "Customize\nToolbar", dllAddInPath, "Revit.GARRILOR.ConfigureToolbar");
                    PushButton tbb1 = settingsPanel.AddItem(tbbc1) as PushButton;
                    tbb1.ToolTip = "Show/Hide Tools and Buttons.";
                    tbb1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.Survey32);
                    tbb1.Image = LoadBitmap(Ribbon.Properties.Resources.Survey16);
                    tbb1.SetContextualHelp(contextHelp);

                    if (showLicensingButton)
                    {
                        //License 
                        PushButtonData tbbl1 = new PushButtonData("License", "Licensing/\nActivation", dllAddInPath, "Revit.GARRILOR.UpdateLicenseInfo");
                        PushButton tbbL1 = settingsPanel.AddItem(tbbl1) as PushButton;
                        tbbL1.ToolTip = "View or activate your license information.";
                        tbbL1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.key32);
                        tbbL1.Image = LoadBitmap(Ribbon.Properties.Resources.key16);
                        tbbL1.SetContextualHelp(contextHelp);
                    }

                    //Documentation
                    PushButtonData tbbd1 = new PushButtonData("Documentation", "Documentation", System.Reflection.Assembly.GetExecutingAssembly().Location, "Revit.GARRILOR.DocumentationOpen");
                    PushButton tbbD1 = settingsPanel.AddItem(tbbd1) as PushButton;
                    tbbD1.ToolTip = "Show/Hide Tools and Buttons.";
                    tbbD1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.book32);
                    tbbD1.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                    tbbD1.SetContextualHelp(contextHelp);

                    if (System.Environment.UserDomainName.ToUpper().Contains("GARNETRA") == true)
                    {
                        if (System.Environment.UserName == "GARRILOR")
                        {
                            PushButtonData tbbb1 = new PushButtonData("TestButton", "Test\nButton", dllAddInPath, "Revit.GARRILOR.UpdateOtherTool2");
                            PushButton tbbB1 = settingsPanel.AddItem(tbbb1) as PushButton;
                            tbbB1.ToolTip = "Caution: Only press if you know what you are doing.";
                            tbbB1.LargeImage = LoadBitmap(Ribbon.Properties.Resources.RFLogo32);
                            tbbB1.Image = LoadBitmap(Ribbon.Properties.Resources.RFLogo16);
                            tbbB1.SetContextualHelp(contextHelp);
                        }
                    }
                }

            }
        }
        //End CreateGARRILORRibbon

        private BitmapSource LoadBitmap(System.Drawing.Bitmap source)
        {
            IntPtr hBitmap = source.GetHbitmap();
            BitmapSource bitmap = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
              hBitmap,
              IntPtr.Zero,
              Int32Rect.Empty,
              BitmapSizeOptions.FromEmptyOptions());
            DeleteObject(hBitmap);
            return bitmap;
        }

        public void CheckRibbonUpdates()
        {
            DateTime createdlllastwritedate = new DateTime();
            DateTime dlllastwritedate = new DateTime();
            string sourcedllstr = null;
            string destdllstr = null;
            string appDataPathBase = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            string rfinstalldir = appDataPathBase + "\\Autodesk\\Revit\\Addins\\2018\\ZenvarexToolsForRevit2018.bundle\\";
            string revcreateinstaller = null;
            revcreateinstaller = rfinstalldir + "Contents\\UpdateUI2018.exe";
            string revinstaller = null;
            revinstaller = "";
            string iniPath = null;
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
                    System.IO.File.Copy(iniPath, "C:\\Revit\\Common\\RFTools.ini", true);
                }
                catch
                {
                }
                System.IO.FileStream fs = new System.IO.FileStream(iniPath, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                System.IO.StreamReader r = new System.IO.StreamReader(fs);
                string line;
                string pathrip = "";
                while ((line = r.ReadLine()) != null)
                {
                    int linefind = line.IndexOf("[2018AddinsNetworkPath]=");
                    if (linefind == -1)
                    {
                    }
                    else
                    {
                        pathrip = line.Substring(24);
                        revinstaller = pathrip + "UpdateUI2018.exe";
                    }
                }
                r.Close();
                if (File.Exists(revcreateinstaller) && File.Exists(revinstaller))
                {
                    createdlllastwritedate = System.IO.File.GetLastWriteTime(revcreateinstaller);
                    dlllastwritedate = System.IO.File.GetLastWriteTime(revinstaller);
                    switch (DateTime.Compare(createdlllastwritedate, dlllastwritedate))
                    {
                        case -1:
                            System.IO.File.Copy(revinstaller, revcreateinstaller, true);
                            break;
                        case 1:
                            break;
                        case 0:
                            break;
                    }
                }
                else
                {
                    if (File.Exists(revinstaller))
                    {
                        System.IO.File.Copy(revinstaller, revcreateinstaller, true);
                    }
                }

                if (File.Exists(revcreateinstaller))
                {
                    sourcedllstr = rfinstalldir + "Contents\\2018Ribbon.dll";
                    destdllstr = pathrip + "2018Ribbon.dll";
                    createdlllastwritedate = System.IO.File.GetLastWriteTime(sourcedllstr);
                    if (File.Exists(destdllstr))
                    {
                        dlllastwritedate = System.IO.File.GetLastWriteTime(destdllstr);
                        switch (DateTime.Compare(createdlllastwritedate, dlllastwritedate))
                        {
                            case -1:
                                System.Diagnostics.Process program = new System.Diagnostics.Process();
                                program.StartInfo.FileName = revcreateinstaller;
                                program.Start();
                                return;
                            case 1:
                                break;
                            case 0:
                                break;
                        }
                    }
                    sourcedllstr = rfinstalldir + "Contents\\2018Bridge.dll";
                    destdllstr = pathrip + "2018Bridge.dll";
                    createdlllastwritedate = System.IO.File.GetLastWriteTime(sourcedllstr);
                    if (File.Exists(destdllstr))
                    {
                        dlllastwritedate = System.IO.File.GetLastWriteTime(destdllstr);
                        switch (DateTime.Compare(createdlllastwritedate, dlllastwritedate))
                        {
                            case -1:
                                System.Diagnostics.Process program = new System.Diagnostics.Process();
                                program.StartInfo.FileName = revcreateinstaller;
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
                string iniPath2 = null;
                iniPath2 = "C:\\Revit\\Common\\FilePaths.ini";
                if (File.Exists(iniPath2))
                {
                    System.IO.File.WriteAllText("C:\\Revit\\Common\\RFTools.ini", Ribbon.Properties.Resources.RFTools);
                }
            }
        }

        public static string ExtractFilename(string filepath)
        {
            if (filepath.Trim().EndsWith("\\"))
                return string.Empty;
            int i = filepath.LastIndexOf('\\');
            if (i == -1)
            {
                if (System.IO.File.Exists(System.Environment.CurrentDirectory + System.IO.Path.DirectorySeparatorChar + filepath))
                    return filepath;
                else
                    return string.Empty;
            }
            else
            {
                if (System.IO.File.Exists(filepath))
                    return filepath.Substring(i + 1);
                else
                    return string.Empty;
            }
        }

        public static string ReadValueFromIni(string ParameterName, string INIPathToRead)
        {
            string functionReturnValue = null;
            functionReturnValue = "";

            if (!string.IsNullOrEmpty(Microsoft.VisualBasic.FileSystem.Dir(INIPathToRead, Microsoft.VisualBasic.FileAttribute.Normal)))
            {
                Array ar1 = null;
                List<string> items1 = new List<string>();
                ar1 = System.IO.File.ReadAllLines(INIPathToRead);
                IEnumerable<string> strmassign1 = ar1 as IEnumerable<string>;
                items1.AddRange(strmassign1);
                Array.Clear(ar1, 0, ar1.Length);
                int i = 0;

                i = 0;
                while (!(i > items1.Count - 1))
                {
                    if (Microsoft.VisualBasic.Strings.InStr(items1[i], "[" + ParameterName + "]=", Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                    {
                        functionReturnValue = Microsoft.VisualBasic.Strings.Mid(items1[i], Microsoft.VisualBasic.Strings.Len(ParameterName) + 4);
                        break;
                    }
                    i += 1;
                }
            }
            return functionReturnValue;
        }

        public static bool WriteorCreateValueAndIni(string IniFilePath, string ParameterName, string ValueToWrite)
        {
            Array ar1 = null;
            List<string> items1 = new List<string>();
            if (File.Exists(IniFilePath))
            {
                ar1 = System.IO.File.ReadAllLines(IniFilePath);
                items1.AddRange(ar1 as IEnumerable<string>);
                Array.Clear(ar1, 0, ar1.Length);
                int i = 0;
                int FindInHolding = 0;
                FindInHolding = -1;
                int HoldingCount = 0;
                HoldingCount = 0;
                i = 0;
                while (!(i > items1.Count - 1))
                {
                    if (Microsoft.VisualBasic.Strings.InStr(items1[i], "[" + ParameterName + "]=", Microsoft.VisualBasic.CompareMethod.Text) > 0)
                    {
                        FindInHolding = i;
                        break;
                    }
                    i += 1;
                }
                if (FindInHolding == -1)
                {
                    items1.Insert(items1.Count, "[" + ParameterName + "]=" + ValueToWrite);
                }
                else
                {
                    items1[FindInHolding] = "[" + ParameterName + "]=" + ValueToWrite;
                }
                ar1 = items1.ToArray();
                IEnumerable<string> strmassign1 = null;
                strmassign1 = ar1 as IEnumerable<string>;
                System.IO.File.WriteAllLines(IniFilePath, strmassign1, Encoding.Unicode);
                return true;
            }
            else
            {
                items1.Add("[" + ParameterName + "]=" + ValueToWrite);
                ar1 = items1.ToArray();
                IEnumerable<string> strmassign3 = null;
                strmassign3 = ar1 as IEnumerable<string>;
                System.IO.File.WriteAllLines(IniFilePath, strmassign3, Encoding.Unicode);
                return true;
            }
        }

    }

}
//End Class
