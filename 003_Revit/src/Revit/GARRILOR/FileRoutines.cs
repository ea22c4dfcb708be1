using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Revit.GARRILOR
{
    /// <summary>
    /// Keeps settings as lines of the form "[Name]=Value".
    /// </summary>
    internal static class FileRoutines
    {
        /// <summary>
        /// Creates My Documents\RFTools Files\Updates\Updates2018.ini with every library at version 1.0.0.
        /// </summary>
        public static void CreateNewUpdateIni()
        {
            string UpdateFolder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\\RFTools Files\\Updates\\";
            Directory.CreateDirectory(UpdateFolder);
            foreach (string Library in new[] { "2018ParameterXfmr", "2018AddIns", "2018Bridge", "2018FormGraph", "2018Ribbon" })
            {
                WriteorCreateValueAndIni(UpdateFolder + "Updates2018.ini", Library, "1.0.0");
            }
        }

        /// <summary>
        /// Compares two library versions part by part as numbers, so that 2.0.0.10 is later than 2.0.0.9; where either
        /// is no version, they are compared as text.
        /// </summary>
        public static int CompareVersions(string First, string Second)
        {
            Version FirstVersion, SecondVersion;
            if (Version.TryParse(First, out FirstVersion) && Version.TryParse(Second, out SecondVersion))
                return FirstVersion.CompareTo(SecondVersion);
            return String.Compare(First, Second);
        }

        /// <summary>
        /// Sets one key in the settings file and rewrites the whole file. The first matching line
        /// is replaced, a missing key is appended, and a missing file is created holding just that
        /// line.
        /// </summary>
        public static void WriteorCreateValueAndIni(string IniFilePath, string ParameterName, string ValueToWrite)
        {
            string[] FileArray;
            List<string> IniFileInfo = new List<string>();
            if (File.Exists(IniFilePath))
            {
                FileArray = File.ReadAllLines(IniFilePath);

                IniFileInfo.AddRange(FileArray);
                Array.Clear(FileArray, 0, FileArray.Length);


                //check to see if info is already in it if so edit it, other wise add
                int x;
                int p = -1;
                for (x = 0; x <= IniFileInfo.Count - 1; x++)
                {

                    // Contains matches the key anywhere in a line, so text before the bracket
                    // still counts as a match.
                    if (IniFileInfo[x].Contains("[" + ParameterName + "]=")) { p = x; break; }
                }

                if (p == -1)
                {
                    IniFileInfo.Insert(IniFileInfo.Count, ("[" + ParameterName + "]=" + ValueToWrite));
                }
                else
                {

                    IniFileInfo[p] = ("[" + ParameterName + "]=" + ValueToWrite);
                }

                FileArray = IniFileInfo.ToArray();


                // Encoding.Unicode writes UTF-16 with a byte-order mark, so other readers of this
                // file must accept that encoding.
                File.WriteAllLines(IniFilePath, FileArray, Encoding.Unicode);
            }
            else
            {
                //IniFile doesn't exist, so add the parameter with the proper info.
                IniFileInfo.Add("[" + ParameterName + "]=" + ValueToWrite);
                FileArray = IniFileInfo.ToArray();
                File.WriteAllLines(IniFilePath, FileArray, Encoding.Unicode);
            }


        }






    }
}
