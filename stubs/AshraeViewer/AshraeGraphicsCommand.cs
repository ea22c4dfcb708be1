// Stand-in for the plug-in ADNPlugin-RMEAshraeViewer.dll, which the bridge copies from the office network folder and
// loads by class name, and which is not part of this source: it writes one line naming its class and the message
// it was handed, and succeeds.
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace ADNPlugin.Revit.RMEAshraeViewer
{
    public class AshraeGraphicsCommand
    {
        public Result Execute(ExternalCommandData revit, ref string message, ElementSet elements)
        {
            Console.WriteLine(GetType().FullName + " " + message);
            return Result.Succeeded;
        }
    }
}
