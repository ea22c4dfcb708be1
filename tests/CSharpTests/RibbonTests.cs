/*
 * Runs the ribbon's startup and shutdown and the Get Updates command against real files under the
 * user's Documents folder. The tests check which dialogs appear and how they are answered. They
 * also check what is written or removed: the install manager's leftovers, the skip entry in the
 * settings file, the updates ini and the updater executable.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Revit.GARRILOR;
using Xunit;

public class RibbonTests
{
    static readonly string Home = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
    static readonly string Settings = Path.Combine(Home, "RFTools Files", "RFSettings.ini");
    static readonly string UpdatesIni = Path.Combine(Home, "RFTools Files", "Updates", "Updates2018.ini");
    static readonly string PerUserManifest = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Revit", "Addins", "2018", "ZenvarexToolsForRevit2018.addin");
    static readonly string Updater = Path.Combine(Path.GetTempPath(), "2018RFToolsWebUpdtr.exe");

    readonly GARRILORRibbon ribbon = new GARRILORRibbon();
    readonly UIControlledApplication revit = new UIControlledApplication("2018");

    /// <summary>
    /// Each test begins with only an empty Updates folder under RFTools Files and no updater in the
    /// temp folder, so any file found afterwards was written by that test.
    /// </summary>
    public RibbonTests()
    {
        if (Directory.Exists(Path.Combine(Home, "RFTools Files"))) Directory.Delete(Path.Combine(Home, "RFTools Files"), true);
        Directory.CreateDirectory(Path.GetDirectoryName(UpdatesIni));
        File.Delete(Updater);
    }

    static void WriteUpdatesIni(string addInsVersion)
    {
        File.WriteAllLines(UpdatesIni, new[] { "[2018ParameterXfmr]=2.0.0.10", "[2018AddIns]=" + addInsVersion, "[2018Bridge]=2.0.0.03", "[2018FormGraph]=1.0.0.00", "[2018Ribbon]=2.0.0.03" });
    }

    [Fact]
    public void StartupCleansUpWhatTheRemovedInstallManagerCreated()
    {
        Directory.CreateDirectory(Path.GetDirectoryName(PerUserManifest));
        File.WriteAllText(PerUserManifest, "<RevitAddIns/>");
        File.WriteAllText(Settings, "[CreatedByInstallManager2018]=True");

        Result result = Result.Failed;
        Assert.Empty(Dialogs.Answering(() => result = ribbon.OnStartup(revit)));
        Assert.Equal(Result.Succeeded, result);
        Assert.False(File.Exists(Settings));
        Assert.False(File.Exists(PerUserManifest));
    }

    [Fact]
    public void ShutdownAsksNothingWhenTheLibrariesAreUpToDate()
    {
        WriteUpdatesIni("2.0.0.10");
        Assert.Empty(Dialogs.Answering(() => ribbon.OnShutdown(revit)));
    }

    [Fact]
    public void ShutdownRemembersASkippedUpdateAndThenAsksNothing()
    {
        WriteUpdatesIni("2.0.0.09");
        // The three dialogs are answered No, Yes and OK in turn. Afterwards the settings file must
        // hold only the skip entry and temp must hold no updater. The next shutdown with the same
        // ini must show no dialog at all.
        Assert.Equal(3, Dialogs.Answering(() => ribbon.OnShutdown(revit), DialogResult.No, DialogResult.Yes, DialogResult.OK).Count);
        Assert.Equal("[2018UpdateVersionToSkip]=Temp", File.ReadAllText(Settings).Trim());
        Assert.False(File.Exists(Updater));

        Assert.Empty(Dialogs.Answering(() => ribbon.OnShutdown(revit)));
    }

    [Fact]
    public void ShutdownWritesTheUpdaterWhenTheUpdateIsWanted()
    {
        WriteUpdatesIni("2.0.0.9");
        // One dialog titled RF Tools Update is answered Yes, and it must leave an updater in temp
        // that begins with the MZ header of a Windows executable.
        Assert.Equal(new[] { "RF Tools Update" }, Dialogs.Answering(() => ribbon.OnShutdown(revit), DialogResult.Yes));
        Assert.Equal("MZ", File.ReadAllText(Updater).Substring(0, 2));
    }

    [Fact]
    public void ShutdownCreatesAMissingUpdatesIniAndComparesAgainstIt()
    {
        File.Delete(UpdatesIni);
        // Both update dialogs are answered No. The ini must then exist again with five lines, one
        // of them exactly [2018Ribbon]=1.0.0.
        Assert.Equal(new[] { "RF Tools Update", "RF Tools Update" }, Dialogs.Answering(() => ribbon.OnShutdown(revit), DialogResult.No, DialogResult.No));
        Assert.Contains("[2018Ribbon]=1.0.0", File.ReadAllLines(UpdatesIni));
        Assert.Equal(5, File.ReadAllLines(UpdatesIni).Length);
    }

    [Fact]
    public void GetUpdatesWritesTheUpdaterIntoTheUpdatesFolderAndStartsIt()
    {
        string message = "";
        Assert.Equal(Result.Succeeded, new ManualUpdatesCheck().Execute(new ExternalCommandData(), ref message, new ElementSet()));
        // The constructor created the Updates folder, so the command writes its updater there
        // rather than falling back to temp.
        Assert.Equal("MZ", File.ReadAllText(Path.Combine(Path.GetDirectoryName(UpdatesIni), "2018RFToolsWebUpdtr.exe")).Substring(0, 2));
    }
}
