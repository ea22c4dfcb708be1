// Stand-in for the tool library 2018ParameterXfmr.dll, which the bridge loads by file and class name and which is
// not part of this source: the tool writes one line naming its class and the message it was handed, and succeeds.
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace Revit.GARRILOR
{
    public class parametermodifier
    {
        public Result Execute(ExternalCommandData revit, ref string message, ElementSet elements)
        {
            Console.WriteLine(GetType().FullName + " " + message);
            return Result.Succeeded;
        }
    }
}
