using System;
using System.IO;
using System.Diagnostics;
using MineVex.Scenery;

namespace MineVex
{
    class Program
    {
        static void Main(string[] args)
        {
            // Checked relative to the current working directory, not the folder of this
            // executable.
            if (File.Exists("Prepar3d.exe"))
            {
                // Get Version of Prepar3d.exe
                FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo("Prepar3d.exe");

                string filename = "MelbetraScenery.cfg";
                // Only exactly one argument replaces the default name; none or several keep it.
                if (args.Length == 1)
                {
                    filename = args[0];
                }

                try
                {
                    // The export result becomes the exit code; any exception falls through to the
                    // -1 exit below.
                    Environment.Exit(Exporter.Instance.ExportScenery(versionInfo.ProductMajorPart, filename));
                }
                catch
                {
                    //Don't do anything here. Just exit the script in the end
                }

                // Return of -1 to indicate something went wrong.
                Environment.Exit(-1);
            }
            else
                Console.WriteLine(
                    "MineVex must be executed in the same directory where the Prepar3d.exe is.");
        }
    }
}
