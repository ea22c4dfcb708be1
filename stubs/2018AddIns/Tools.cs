// Stand-in for the tool library 2018AddIns.dll, which the bridge loads by file and class name and which is not
// part of this source: each tool writes one line naming its class and the message it was handed, and succeeds.
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace Revit.GARRILOR
{
    public abstract class Tool
    {
        public Result Execute(ExternalCommandData revit, ref string message, ElementSet elements)
        {
            Console.WriteLine(GetType().FullName + " " + message);
            return Result.Succeeded;
        }
    }

    public class FamilyParamScheduler2
    {
        public Result Execute(UIApplication revitApp)
        {
            Console.WriteLine(GetType().FullName);
            return Result.Succeeded;
        }
    }

    public class AHUWizard : Tool { }
    public class CADLineWeightFile : Tool { }
    public class CircuitTagForSchedule : Tool { }
    public class CktNameAndRating : Tool { }
    public class Create3DViews : Tool { }
    public class Create3DViewsCeiling : Tool { }
    public class Create3DViewsDrawBox : Tool { }
    public class Create3DViewsDrawBoxShowCutPlane : Tool { }
    public class Create3DViewsLevelOnly : Tool { }
    public class Create3DViewsSelectedItems : Tool { }
    public class CreateViewsAndSheets : Tool { }
    public class DXL : Tool { }
    public class ElecFixtureCktTagger : Tool { }
    public class ElementTag : Tool { }
    public class FamilyLoadForm : Tool { }
    public class FreeMove : Tool { }
    public class HomeRunCreator : Tool { }
    public class LicenseInfo : Tool { }
    public class MergeCkts : Tool { }
    public class ModelExport : Tool { }
    public class OpenProjectFolder : Tool { }
    public class OpenSelectedLink : Tool { }
    public class OtherTool2 : Tool { }
    public class PLinker : Tool { }
    public class RaytraceCopyWindows : Tool { }
    public class RaytraceElementCreatorSub : Tool { }
    public class RaytraceMoveDown : Tool { }
    public class RaytraceMoveToClosestWall : Tool { }
    public class RaytraceMoveUp : Tool { }
    public class RemoveFromCkt : Tool { }
    public class SetRevitIniValues : Tool { }
    public class ShowSelection : Tool { }
    public class SpaceAndZoneTools : Tool { }
    public class TrainingSurvey : Tool { }
}
