/*
 * Runs as a Revit external application that installs or updates its own add-in bundle each time
 * Revit starts. OnStartup calls LoadRFTools, which checks whether the add-in manifest is present
 * in the per-computer plugin folder or the per-user Addins folder. If it is, each of five DLLs in
 * the per-user bundle is compared with the version embedded in this assembly and overwritten when
 * older, and the new version is recorded in an ini under My Documents. If not, the DLLs, manifest
 * and help files are written from embedded resources, so the next start takes the update branch.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using RFInstallManager.Properties;
using System;
using System.IO;
using System.Windows.Forms;

namespace Revit.GARRILOR
{
    /// <summary>
    /// Implements the class of External Autodesk Revit Application interface.
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    [Journaling(JournalingMode.NoCommandData)]
    public class RFInstallManager : IExternalApplication

    {
        /// <summary>
        /// The year also appears as a literal in the file names below, so a new release must change
        /// every occurrence.
        /// </summary>
        private const string VersionYear = "2018";
        /// <summary>
        /// Revit's per-user Addins folder for this year, where the fresh install writes the
        /// manifest.
        /// </summary>
        string PerUserAddinFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Autodesk\\Revit\\Addins\\" + VersionYear + "\\";
        /// <summary>
        /// Per-user bundle folder, a child of the Addins folder, so creating it also creates the
        /// Addins folder the manifest needs.
        /// </summary>
        string PerUserInstallFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Autodesk\\Revit\\Addins\\" + VersionYear + "\\" + "ZenvarexToolsForRevit" + VersionYear + ".bundle\\";
        /// <summary>
        /// Only probed for the manifest; nothing is ever written under this per-computer path.
        /// </summary>
        string PerComputerInstallFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Autodesk\\ApplicationPlugins\\" + "ZenvarexToolsForRevit" + VersionYear + ".bundle\\" + "Contents\\";
        /// <summary>
        /// Static paths are read once, when the type is first used, and are shared by every
        /// instance.
        /// </summary>
        static string UserAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        static string AppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        static string MyDocsPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);

        #region IExternalApplication implementation.

        /// <summary>
        /// Executed when Revit application is started.
        /// </summary>
        /// <param name="application"> UIApplication class instance.</param>
        /// <returns> Returns Autodesk.Revit.UI.Result enumeration value </returns>
        public Autodesk.Revit.UI.Result OnStartup(UIControlledApplication application)
        {
            try
            {
                // LoadRFTools catches its own exceptions and only shows a message, so a failed
                // install or update still returns Succeeded here.
                LoadRFTools(application);
                return Autodesk.Revit.UI.Result.Succeeded;
            }
            catch (Exception goof)
            {
                // Reached only if an exception escapes LoadRFTools; returning Failed reports the
                // failed startup to Revit.
                MessageBox.Show(goof.ToString(), "Error In RF Tools Loader");
                return Autodesk.Revit.UI.Result.Failed;
            }
        }

        /// <summary>
        /// Executed when Revit is closed.
        /// </summary>
        /// <param name="application"> UIApplication class instance.</param>
        /// <returns> Returns Autodesk.Revit.UI.Result enumeration value </returns>
        public Autodesk.Revit.UI.Result OnShutdown(UIControlledApplication application)
        {
            // Nothing is released at shutdown, because startup leaves no open handles or state.
            return Autodesk.Revit.UI.Result.Succeeded;
        }

        #endregion


        /// <param name="application"> UIApplication class instance.</param>
        private void LoadRFTools(UIControlledApplication application)
        {
            // Updates and fresh installs both use the per-user bundle, even when only the
            // per-computer manifest was found; in that case DLLs absent from the per-user folder
            // are skipped.
            string InstallFolder = PerUserInstallFolder;

            // Versions of the DLLs embedded in this assembly; each must match the bytes of its
            // resource, or an older disk copy is replaced again on every start.
            string addinsdllver = "2.0.0.10";
            string paramxfmrdllver = "2.0.0.10";
            string bridgedllver = "2.0.0.03";
            string rfformgraphdllver = "1.0.0.00" ;
            string ribbondllver = "2.0.0.03";
            try {
            // The manifest's presence is the only test of whether the tools are already installed.
            if (File.Exists(PerComputerInstallFolder + "ZenvarexToolsForRevit" + VersionYear + ".addin")|| File.Exists(PerUserAddinFolder + "ZenvarexToolsForRevit" + VersionYear + ".addin"))

                    {
                    string DownloadPath = MyDocsPath + "\\RFTools Files\\" + "Updates\\";
                    Directory.CreateDirectory(DownloadPath);
                    // Gives My Documents\RFTools Files\Updates\Updates2018.ini, the file that
                    // records each updated DLL version.
                    string IniLocation = DownloadPath + "Updates" +  VersionYear + ".ini";
                    string LocalDLLName = InstallFolder + "Contents\\" + "2018Ribbon.dll";
                    // A DLL missing from disk is neither restored nor updated; only copies already
                    // present are compared.
                    if (File.Exists(LocalDLLName))
                    {
                        //compare version of local dll to version of lastest version
                        if (FileRoutines.CompareVersions(System.Diagnostics.FileVersionInfo.GetVersionInfo(LocalDLLName).FileVersion.ToString(),ribbondllver) <0)
                        {  //version on disk is older than latest version -update it.
                            try
                            {
                                // The ini entry is written only after the DLL write succeeds; any
                                // failure here is swallowed and the loop goes on to the next DLL.
                                File.WriteAllBytes(LocalDLLName, Resources._2018Ribbon);
                                FileRoutines.WriteorCreateValueAndIni(IniLocation, "2018Ribbon", ribbondllver);
                            }
                            catch { }
                            

                        }

                    }

                    // The same check-and-replace steps repeat for each remaining DLL, each with
                    // its own inner try, so one failed write does not stop the others.
                    LocalDLLName = InstallFolder + "Contents\\" + "2018Bridge.dll";
                    if (File.Exists(LocalDLLName))
                    {
                        //compare version of local dll to version of lastest version
                        if (FileRoutines.CompareVersions(System.Diagnostics.FileVersionInfo.GetVersionInfo(LocalDLLName).FileVersion.ToString(), bridgedllver) <0)
                        {  //version on disk is older than latest version -update it.
                            try
                            {
                                File.WriteAllBytes(LocalDLLName, Resources._2018Bridge);
                                FileRoutines.WriteorCreateValueAndIni(IniLocation, "2018Bridge", bridgedllver);
                            }
                            catch { }


                        }

                    }

                    LocalDLLName = InstallFolder + "Contents\\" + "2018AddIns.dll";
                    if (File.Exists(LocalDLLName))
                    {
                        //compare version of local dll to version of lastest version
                        if (FileRoutines.CompareVersions(System.Diagnostics.FileVersionInfo.GetVersionInfo(LocalDLLName).FileVersion.ToString(), addinsdllver) <0)
                        {  //version on disk is older than latest version -update it.
                            try
                            {
                                File.WriteAllBytes(LocalDLLName, Resources._2018AddIns);
                                FileRoutines.WriteorCreateValueAndIni(IniLocation, "2018AddIns", addinsdllver);
                            }
                            catch { }


                        }

                    }
                    LocalDLLName = InstallFolder + "Contents\\" + "2018ParameterXfmr.dll";
                    if (File.Exists(LocalDLLName))
                    {
                        //compare version of local dll to version of lastest version
                        if (FileRoutines.CompareVersions(System.Diagnostics.FileVersionInfo.GetVersionInfo(LocalDLLName).FileVersion.ToString(), paramxfmrdllver) <0)
                        {  //version on disk is older than latest version -update it.
                            try
                            {
                                File.WriteAllBytes(LocalDLLName, Resources._2018ParameterXfmr);
                                FileRoutines.WriteorCreateValueAndIni(IniLocation, "2018ParameterXfmr", paramxfmrdllver);
                            }
                            catch { }


                        }

                    }
                    LocalDLLName = InstallFolder + "Contents\\" + "2018FormGraph.dll";
                    if (File.Exists(LocalDLLName))
                    {
                        //compare version of local dll to version of lastest version
                        if (FileRoutines.CompareVersions(System.Diagnostics.FileVersionInfo.GetVersionInfo(LocalDLLName).FileVersion.ToString(), rfformgraphdllver) <0)
                        {  //version on disk is older than latest version -update it.
                            try
                            {
                                File.WriteAllBytes(LocalDLLName, Resources._2018FormGraph);
                                FileRoutines.WriteorCreateValueAndIni(IniLocation, "2018FormGraph", rfformgraphdllver);
                            }
                            catch { }


                        }

                    }

                }
                else
                {
                    //Creates the Per-User Install Folder if necessary
                    Directory.CreateDirectory(InstallFolder);
                    // CreateDirectory builds every missing parent, so this one call makes
                    // Contents, Help and Help\Resources.
                    Directory.CreateDirectory(InstallFolder + "Contents\\" + "Help\\" + "Resources\\");


                    // WriteAllBytes overwrites any existing file of the same name.
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "2018AddIns.dll", Resources._2018AddIns);
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "2018Bridge.dll", Resources._2018Bridge);
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "2018FormGraph.dll", Resources._2018FormGraph);
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "2018ParameterXfmr.dll", Resources._2018ParameterXfmr);
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "2018Ribbon.dll", Resources._2018Ribbon);
                    // Written last among the binaries; the manifest's existence is what routes
                    // later starts into the update branch.
                    File.WriteAllBytes(PerUserAddinFolder + "ZenvarexToolsForRevit2018.addin", Resources.ZenvarexToolsForRevit2018);

                    // Help page, its stylesheet and images go into Help and Help\Resources, where
                    // the page is expected to find them by these exact file names.
                    File.WriteAllText(InstallFolder + "Contents\\" + "Help\\" + "ZenvarexToolsForRevit2018Help.htm", Resources.ZenvarexToolsForRevit2018Help);
                    File.WriteAllText(InstallFolder + "Contents\\" + "Help\\" + "Resources\\" + "appstore-combined.min.css", Resources.appstore_combined_min);
                    // Embedded bitmaps are saved with Image.Save from a file name, so the encoder
                    // is not chosen here.
                    Resources.mqdefault_1_.Save(InstallFolder + "Contents\\" + "Help\\" + "Resources\\" + "mqdefault(1).jpg");
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "Help\\" + "Resources\\ZenvarexToolsForRevitUserGuide.pdf", Resources.ZenvarexToolsForRevitUserGuide);
                 
                    Resources.mqdefault_2_.Save(InstallFolder + "Contents\\" + "Help\\" + "Resources\\" + "mqdefault(2).jpg");
                    Resources.mqdefault.Save(InstallFolder + "Contents\\" + "Help\\" + "Resources\\" + "mqdefault.jpg");

                    Resources.resized_5a683c65_cade_40b7_b128_a94a48d22d7d_.Save(InstallFolder + "Contents\\" + "Help\\" + "Resources\\resized_5a683c65-cade-40b7-b128-a94a48d22d7d_" + ".png");
                    File.WriteAllBytes(InstallFolder + "Contents\\" + "Help\\" + "Resources\\RFT.ico", Resources.RFTico);
                    Resources.ZenvaRexLogo_256.Save(InstallFolder + "Contents\\" + "Help\\" + "Resources\\ZenvaRexLogo 256" + ".png");
                    // SpecialFolder.Personal is the same value as MyDocuments, so this is the same
                    // RFTools Files folder that holds Updates.
                    string DocumentsPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    string RFToolsFilesPath = DocumentsPath + "\\RFTools Files\\";
               
                    Directory.CreateDirectory(RFToolsFilesPath);
                    // Writes "[CreatedByInstallManager2018]=True" as a UTF-16 line, adding it to
                    // RFSettings.ini or creating that file.
                    FileRoutines.WriteorCreateValueAndIni(RFToolsFilesPath + "RFSettings.ini", "CreatedByInstallManager2018", "True");
                }



            }
            catch (Exception CantInstallEx)
            {

                // Shows only the exception message; a failure partway through leaves the files
                // written so far in place.
                System.Windows.Forms.MessageBox.Show(CantInstallEx.Message);
            }

        }
    }
}
