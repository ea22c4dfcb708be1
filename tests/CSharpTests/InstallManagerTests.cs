using System;
using System.Diagnostics;
using System.IO;
using Autodesk.Revit.UI;
using Revit.GARRILOR;
using Xunit;

public class InstallManagerTests
{
    static readonly string AddinFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Revit", "Addins", "2018");
    static readonly string Contents = Path.Combine(AddinFolder, "ZenvarexToolsForRevit2018.bundle", "Contents");
    static readonly string Documents = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "RFTools Files");
    static readonly string[] Libraries = { "2018AddIns", "2018Bridge", "2018FormGraph", "2018ParameterXfmr", "2018Ribbon" };

    readonly UIControlledApplication revit = new UIControlledApplication("2018");

    /// <summary>
    /// xUnit builds a new instance for each test, so this constructor deletes the whole per-user
    /// add-in folder and the RFTools Files folder before every test. Tests share these real
    /// folders, which is why the test assembly turns parallel runs off.
    /// </summary>
    public InstallManagerTests()
    {
        if (Directory.Exists(AddinFolder)) Directory.Delete(AddinFolder, true);
        if (Directory.Exists(Documents)) Directory.Delete(Documents, true);
    }

    [Fact]
    public void FirstStartInstallsTheBundle()
    {
        Assert.Empty(Dialogs.Answering(() => new Revit.GARRILOR.RFInstallManager().OnStartup(revit)));

        foreach (string library in Libraries)
            Assert.True(File.Exists(Path.Combine(Contents, library + ".dll")), library);
        Assert.Contains("Revit.GARRILOR.GARRILORRibbon", File.ReadAllText(Path.Combine(AddinFolder, "ZenvarexToolsForRevit2018.addin")));
        Assert.True(File.Exists(Path.Combine(Contents, "Help", "ZenvarexToolsForRevit2018Help.htm")));
        Assert.True(File.Exists(Path.Combine(Contents, "Help", "Resources", "appstore-combined.min.css")));
        Assert.True(File.Exists(Path.Combine(Contents, "Help", "Resources", "ZenvarexToolsForRevitUserGuide.pdf")));
        Assert.Equal("[CreatedByInstallManager2018]=True", File.ReadAllText(Path.Combine(Documents, "RFSettings.ini")).Trim());
    }

    [Fact]
    public void LaterStartReplacesOnlyOlderLibrariesAndRecordsTheirVersions()
    {
        new Revit.GARRILOR.RFInstallManager().OnStartup(revit);
        string addIns = Path.Combine(Contents, "2018AddIns.dll"), bridge = Path.Combine(Contents, "2018Bridge.dll"), parameterXfmr = Path.Combine(Contents, "2018ParameterXfmr.dll");
        File.Copy(Path.Combine(Contents, "2018FormGraph.dll"), addIns, true);
        File.Copy(typeof(InstallManagerTests).Assembly.Location, parameterXfmr, true);
        DateTime bridgeWritten = new DateTime(2018, 1, 1);
        // Only the write time changes, not the content, so the later check that it is unchanged
        // shows the second start did not rewrite this library.
        File.SetLastWriteTime(bridge, bridgeWritten);

        Assert.Empty(Dialogs.Answering(() => new Revit.GARRILOR.RFInstallManager().OnStartup(revit)));

        Assert.Equal("2.0.0.10", FileVersionInfo.GetVersionInfo(addIns).FileVersion);
        Assert.Equal("2.0.0.10", FileVersionInfo.GetVersionInfo(parameterXfmr).FileVersion);
        Assert.Equal(bridgeWritten, File.GetLastWriteTime(bridge));
        Assert.Equal(new[] { "[2018AddIns]=2.0.0.10", "[2018ParameterXfmr]=2.0.0.10" }, File.ReadAllLines(Path.Combine(Documents, "Updates", "Updates2018.ini")));
    }
}
