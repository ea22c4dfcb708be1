using System;
using System.Diagnostics;
using System.IO;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace Revit.GARRILOR
{
    /// <summary>
    /// Get Updates: writes the web updater into the RF Tools Files updates folder (the temp folder where that
    /// fails) and starts it.
    /// </summary>
    [Transaction(TransactionMode.ReadOnly)]
    [Regeneration(RegenerationOption.Manual)]
    [Journaling(JournalingMode.NoCommandData)]
    public class ManualUpdatesCheck : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            string localDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\RFTools Files\\Updates\\";
            string localInstaller = localDir + "2018RFToolsWebUpdtr.exe";
            try
            {
                Directory.CreateDirectory(localDir);
                File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
            }
            catch (Exception)
            {
                localInstaller = Path.GetTempPath() + "2018RFToolsWebUpdtr.exe";
                File.WriteAllBytes(localInstaller, Ribbon.Properties.Resources._2018DaltaZa);
            }
            Process.Start(new ProcessStartInfo(localInstaller) { UseShellExecute = true });
            return Result.Succeeded;
        }
    }

    /// <summary>
    /// Documentation: opens the help page beside the ribbon with the program the system opens such files with.
    /// </summary>
    [Transaction(TransactionMode.ReadOnly)]
    [Regeneration(RegenerationOption.Manual)]
    [Journaling(JournalingMode.NoCommandData)]
    public class DocumentationOpen : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            string helpFilePath = System.Reflection.Assembly.GetExecutingAssembly().Location.Replace("2018Ribbon.dll", "Help/ZenvarexToolsForRevit2018Help.htm");
            Process.Start(new ProcessStartInfo(helpFilePath) { UseShellExecute = true });
            return Result.Succeeded;
        }
    }
}
