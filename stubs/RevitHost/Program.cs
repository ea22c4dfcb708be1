// Host example: a stand-in for Revit 2018 itself, doing Revit's part and no more. It loads the Application add-ins
// that the .addin manifests in Revit 2018's folders name and starts them, runs each command named on its command
// line (an assembly path and a class name, as a ribbon button names them), then shuts the add-ins down.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

static class Program
{
    static int Main(string[] args)
    {
        string perComputer = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Autodesk", "ApplicationPlugins");
        string perUser = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Autodesk", "Revit", "Addins", "2018");
        IEnumerable<string> manifests = Enumerable.Empty<string>();
        if (Directory.Exists(perComputer))
            manifests = Directory.GetDirectories(perComputer, "*.bundle").SelectMany(bundle => Directory.GetFiles(bundle, "*.addin"));
        if (Directory.Exists(perUser))
            manifests = manifests.Concat(Directory.GetFiles(perUser, "*.addin"));

        UIControlledApplication application = new UIControlledApplication("2018");
        List<IExternalApplication> started = new List<IExternalApplication>();
        foreach (string manifest in manifests.ToList())
        {
            foreach (XElement addIn in XDocument.Load(manifest).Root.Elements("AddIn").Where(a => (string)a.Attribute("Type") == "Application"))
            {
                string assembly = Path.Combine(Path.GetDirectoryName(manifest), ((string)addIn.Element("Assembly")).Replace('\\', Path.DirectorySeparatorChar));
                IExternalApplication app = (IExternalApplication)Create(assembly, (string)addIn.Element("FullClassName"));
                Console.WriteLine("OnStartup " + app.GetType().FullName + ": " + app.OnStartup(application));
                started.Add(app);
            }
        }

        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            string message = "";
            try
            {
                IExternalCommand command = (IExternalCommand)Create(args[i], args[i + 1]);
                Console.WriteLine("Execute " + args[i + 1] + ": " + command.Execute(new ExternalCommandData(), ref message, new ElementSet()));
            }
            catch (Exception e)
            {
                // Revit reports a command that throws as failed and goes on.
                Console.WriteLine("Execute " + args[i + 1] + ": Failed: " + (e.InnerException ?? e).Message);
            }
        }

        foreach (IExternalApplication app in started)
            Console.WriteLine("OnShutdown " + app.GetType().FullName + ": " + app.OnShutdown(application));
        return 0;
    }

    static object Create(string assemblyPath, string className)
    {
        return Assembly.LoadFrom(Path.GetFullPath(assemblyPath)).CreateInstance(className, false);
    }
}
