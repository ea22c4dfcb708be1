// Stand-in for Revit 2018's API (RevitAPI.dll and RevitAPIUI.dll), the host program's own library, which is not
// rebuilt: only the types and members that the four parts use, doing the least that lets their code run.
// Ribbon images are plain objects here, since WPF's image types do not load under Mono.
using System.Collections.Generic;

namespace Autodesk.Revit.Attributes
{
    public enum TransactionMode { Manual, ReadOnly }
    public enum RegenerationOption { Manual }
    public enum JournalingMode { NoCommandData }

    public class TransactionAttribute : System.Attribute
    {
        public TransactionAttribute(TransactionMode mode) { }
    }

    public class RegenerationAttribute : System.Attribute
    {
        public RegenerationAttribute(RegenerationOption option) { }
    }

    public class JournalingAttribute : System.Attribute
    {
        public JournalingAttribute(JournalingMode mode) { }
    }
}

namespace Autodesk.Revit.DB
{
    public class ElementSet { }
}

namespace Autodesk.Revit.UI.Selection
{
    public class Selection { }
}

namespace Autodesk.Revit.UI
{
    using Autodesk.Revit.DB;

    public enum Result { Failed = -1, Succeeded = 0, Cancelled = 1 }

    public interface IExternalCommand
    {
        Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements);
    }

    public interface IExternalApplication
    {
        Result OnStartup(UIControlledApplication application);
        Result OnShutdown(UIControlledApplication application);
    }

    public class UIApplication { }

    public class ExternalCommandData
    {
        public UIApplication Application { get; } = new UIApplication();
    }

    public class ControlledApplication
    {
        public string VersionNumber { get; }
        public ControlledApplication(string versionNumber) { VersionNumber = versionNumber; }
    }

    public class UIControlledApplication
    {
        public ControlledApplication ControlledApplication { get; }
        public UIControlledApplication(string versionNumber) { ControlledApplication = new ControlledApplication(versionNumber); }
        /// <summary>
        /// Creates nothing here and accepts any name, even one already used; Revit adds the tab and
        /// throws for a tab name that already exists.
        /// </summary>
        public void CreateRibbonTab(string tabName) { }
        public RibbonPanel CreateRibbonPanel(string tabName, string panelName) { return new RibbonPanel(); }
    }

    public enum ContextualHelpType { ChmFile }

    public class ContextualHelp
    {
        public ContextualHelp(ContextualHelpType helpType, string helpPath) { }
    }

    public abstract class RibbonItemData
    {
        public string ToolTip { get; set; }
        public object Image { get; set; }
        public object LargeImage { get; set; }
        public void SetContextualHelp(ContextualHelp help) { }
    }

    public class PushButtonData : RibbonItemData
    {
        /// <summary>
        /// All four arguments are dropped, so a button made from this data never runs its class;
        /// Revit keeps the assembly path and class name and runs that command when the button is
        /// clicked.
        /// </summary>
        public PushButtonData(string name, string text, string assemblyName, string className) { }
    }

    public class PulldownButtonData : RibbonItemData
    {
        public PulldownButtonData(string name, string text) { }
    }

    public class RibbonItem
    {
        public string ToolTip { get; set; }
        public string LongDescription { get; set; }
        public void SetContextualHelp(ContextualHelp help) { }
    }

    public class RibbonButton : RibbonItem
    {
        public object Image { get; set; }
        public object LargeImage { get; set; }
    }

    public class PushButton : RibbonButton { }

    public class PulldownButton : RibbonButton
    {
        public PushButton AddPushButton(PushButtonData data) { return new PushButton(); }
    }

    public class RibbonPanel
    {
        public RibbonItem AddItem(RibbonItemData data)
        {
            return data is PulldownButtonData ? new PulldownButton() : (RibbonItem)new PushButton();
        }

        public IList<RibbonItem> AddStackedItems(RibbonItemData first, RibbonItemData second)
        {
            return new List<RibbonItem> { AddItem(first), AddItem(second) };
        }

        public IList<RibbonItem> AddStackedItems(RibbonItemData first, RibbonItemData second, RibbonItemData third)
        {
            return new List<RibbonItem> { AddItem(first), AddItem(second), AddItem(third) };
        }
    }
}
