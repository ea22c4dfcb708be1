// The ribbon's resources (Properties/Resources.resx): its button images, the updater it writes and the office's
// RFTools.ini that CheckRibbonUpdates restores.
namespace Ribbon.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    resourceMan = new global::System.Resources.ResourceManager("Ribbon.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static System.Drawing.Bitmap CeilingSlice16 => (System.Drawing.Bitmap)ResourceManager.GetObject("CeilingSlice16", null);
        internal static System.Drawing.Bitmap CeilingSlice32 => (System.Drawing.Bitmap)ResourceManager.GetObject("CeilingSlice32", null);
        internal static System.Drawing.Bitmap CktMove16 => (System.Drawing.Bitmap)ResourceManager.GetObject("CktMove16", null);
        internal static System.Drawing.Bitmap CktMove32 => (System.Drawing.Bitmap)ResourceManager.GetObject("CktMove32", null);
        internal static System.Drawing.Bitmap CopyWindows16 => (System.Drawing.Bitmap)ResourceManager.GetObject("CopyWindows16", null);
        internal static System.Drawing.Bitmap CopyWindows32 => (System.Drawing.Bitmap)ResourceManager.GetObject("CopyWindows32", null);
        internal static System.Drawing.Bitmap Disconnect16 => (System.Drawing.Bitmap)ResourceManager.GetObject("Disconnect16", null);
        internal static System.Drawing.Bitmap Disconnect32 => (System.Drawing.Bitmap)ResourceManager.GetObject("Disconnect32", null);
        internal static System.Drawing.Bitmap DraftXL16 => (System.Drawing.Bitmap)ResourceManager.GetObject("DraftXL16", null);
        internal static System.Drawing.Bitmap DraftXL32 => (System.Drawing.Bitmap)ResourceManager.GetObject("DraftXL32", null);
        internal static System.Drawing.Bitmap ElementTagger16 => (System.Drawing.Bitmap)ResourceManager.GetObject("ElementTagger16", null);
        internal static System.Drawing.Bitmap ElementTagger32 => (System.Drawing.Bitmap)ResourceManager.GetObject("ElementTagger32", null);
        internal static System.Drawing.Bitmap FloorPlan3D16 => (System.Drawing.Bitmap)ResourceManager.GetObject("FloorPlan3D16", null);
        internal static System.Drawing.Bitmap FloorPlan3D32 => (System.Drawing.Bitmap)ResourceManager.GetObject("FloorPlan3D32", null);
        internal static System.Drawing.Bitmap HomeRunCreate16 => (System.Drawing.Bitmap)ResourceManager.GetObject("HomeRunCreate16", null);
        internal static System.Drawing.Bitmap HomeRunCreate32 => (System.Drawing.Bitmap)ResourceManager.GetObject("HomeRunCreate32", null);
        internal static System.Drawing.Bitmap LevelSlice16 => (System.Drawing.Bitmap)ResourceManager.GetObject("LevelSlice16", null);
        internal static System.Drawing.Bitmap LevelSlice32 => (System.Drawing.Bitmap)ResourceManager.GetObject("LevelSlice32", null);
        internal static System.Drawing.Bitmap LinkCAD16 => (System.Drawing.Bitmap)ResourceManager.GetObject("LinkCAD16", null);
        internal static System.Drawing.Bitmap LinkCAD32 => (System.Drawing.Bitmap)ResourceManager.GetObject("LinkCAD32", null);
        internal static System.Drawing.Bitmap ParameterScheduler16 => (System.Drawing.Bitmap)ResourceManager.GetObject("ParameterScheduler16", null);
        internal static System.Drawing.Bitmap ParameterScheduler32 => (System.Drawing.Bitmap)ResourceManager.GetObject("ParameterScheduler32", null);
        internal static System.Drawing.Bitmap ParameterTransformer16 => (System.Drawing.Bitmap)ResourceManager.GetObject("ParameterTransformer16", null);
        internal static System.Drawing.Bitmap ParameterTransformer32 => (System.Drawing.Bitmap)ResourceManager.GetObject("ParameterTransformer32", null);
        internal static System.Drawing.Bitmap Parameter_Linker16 => (System.Drawing.Bitmap)ResourceManager.GetObject("Parameter_Linker16", null);
        internal static System.Drawing.Bitmap Parameter_Linker32 => (System.Drawing.Bitmap)ResourceManager.GetObject("Parameter_Linker32", null);
        internal static System.Drawing.Bitmap ProjectSetup16 => (System.Drawing.Bitmap)ResourceManager.GetObject("ProjectSetup16", null);
        internal static System.Drawing.Bitmap ProjectSetup32 => (System.Drawing.Bitmap)ResourceManager.GetObject("ProjectSetup32", null);
        internal static System.Drawing.Bitmap RFLogo16 => (System.Drawing.Bitmap)ResourceManager.GetObject("RFLogo16", null);
        internal static System.Drawing.Bitmap RFLogo32 => (System.Drawing.Bitmap)ResourceManager.GetObject("RFLogo32", null);
        internal static System.Drawing.Bitmap RF_Download16 => (System.Drawing.Bitmap)ResourceManager.GetObject("RF_Download16", null);
        internal static System.Drawing.Bitmap RF_Download32 => (System.Drawing.Bitmap)ResourceManager.GetObject("RF_Download32", null);
        internal static System.Drawing.Bitmap RaytraceCreator16 => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceCreator16", null);
        internal static System.Drawing.Bitmap RaytraceCreator32 => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceCreator32", null);
        internal static System.Drawing.Bitmap RaytraceMoveDown16red => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceMoveDown16red", null);
        internal static System.Drawing.Bitmap RaytraceMoveDown32red => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceMoveDown32red", null);
        internal static System.Drawing.Bitmap RaytraceMoveLeftRight16 => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceMoveLeftRight16", null);
        internal static System.Drawing.Bitmap RaytraceMoveLeftRight32 => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceMoveLeftRight32", null);
        internal static System.Drawing.Bitmap RaytraceMoveUp16red => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceMoveUp16red", null);
        internal static System.Drawing.Bitmap RaytraceMoveUp32red => (System.Drawing.Bitmap)ResourceManager.GetObject("RaytraceMoveUp32red", null);
        internal static System.Drawing.Bitmap RvtExport16 => (System.Drawing.Bitmap)ResourceManager.GetObject("RvtExport16", null);
        internal static System.Drawing.Bitmap RvtExport32 => (System.Drawing.Bitmap)ResourceManager.GetObject("RvtExport32", null);
        internal static System.Drawing.Bitmap SectionBox16 => (System.Drawing.Bitmap)ResourceManager.GetObject("SectionBox16", null);
        internal static System.Drawing.Bitmap SectionBox32 => (System.Drawing.Bitmap)ResourceManager.GetObject("SectionBox32", null);
        internal static System.Drawing.Bitmap Survey16 => (System.Drawing.Bitmap)ResourceManager.GetObject("Survey16", null);
        internal static System.Drawing.Bitmap Survey32 => (System.Drawing.Bitmap)ResourceManager.GetObject("Survey32", null);
        internal static System.Drawing.Bitmap book32 => (System.Drawing.Bitmap)ResourceManager.GetObject("book32", null);
        internal static System.Drawing.Bitmap folder16 => (System.Drawing.Bitmap)ResourceManager.GetObject("folder16", null);
        internal static System.Drawing.Bitmap folder32 => (System.Drawing.Bitmap)ResourceManager.GetObject("folder32", null);
        internal static System.Drawing.Bitmap key16 => (System.Drawing.Bitmap)ResourceManager.GetObject("key16", null);
        internal static System.Drawing.Bitmap key32 => (System.Drawing.Bitmap)ResourceManager.GetObject("key32", null);
        internal static System.Drawing.Bitmap magnify16 => (System.Drawing.Bitmap)ResourceManager.GetObject("magnify16", null);
        internal static System.Drawing.Bitmap magnify32 => (System.Drawing.Bitmap)ResourceManager.GetObject("magnify32", null);
        internal static System.Drawing.Bitmap move16 => (System.Drawing.Bitmap)ResourceManager.GetObject("move16", null);
        internal static System.Drawing.Bitmap move32 => (System.Drawing.Bitmap)ResourceManager.GetObject("move32", null);
        internal static byte[] _2018DaltaZa => (byte[])ResourceManager.GetObject("_2018DaltaZa", null);
        internal static string RFTools => ResourceManager.GetString("RFTools", null);
    }
}
