/*
 * Runs the built MineVex.exe under mono as a child process and checks its exit code, its console
 * output and the merged config it writes. Each test lays out scenery.cfg, add-ons.cfg and
 * add-on.xml files in a fresh work folder and under Common. Run points the per-user config
 * location into the work folder, so the per-user add-ons.cfg a test writes is the one mono
 * resolves. Dispose removes both trees, so tests that write into Common must not run at the same
 * time.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace MineVex.Tests
{
    /// <summary>
    /// MineVex run as its users run it: mono MineVex.exe in a folder, beside the Prepar3d stand-in
    /// or not.
    /// </summary>
    public class ExportTests : IDisposable
    {
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// An absolute machine-wide folder shared by every test instance, not a per-test temporary
        /// one, which is why Dispose deletes it whole.
        /// </summary>
        static readonly string Common = "/usr/share/Lockheed Martin";
        /// <summary>
        /// Unique per test because xUnit builds a new class instance for each test; the N format
        /// gives 32 hex digits with no dashes.
        /// </summary>
        readonly string work = Path.Combine(Path.GetTempPath(), "minevex-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            // Common exists only when a test wrote into it, which the last test does not; work
            // needs no check because every test creates it, directly or through sim.
            if (Directory.Exists(Common)) Directory.Delete(Common, true);
            Directory.Delete(work, true);
        }

        string Run(string folder, string arguments, out int exitCode)
        {
            // The exe path is quoted so a base directory with spaces still works; arguments is
            // appended raw, holding the output file name or nothing.
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "MineVex.exe") + "\" " + arguments)
            {
                WorkingDirectory = folder,
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            // Mono resolves the per-user application data folder from XDG_CONFIG_HOME, so the user
            // add-ons.cfg under work/config is picked up instead of the real home folder.
            start.EnvironmentVariables["XDG_CONFIG_HOME"] = Path.Combine(work, "config");
            using (var process = Process.Start(start))
            {
                // Reading all output before WaitForExit keeps the child from blocking on a full
                // redirected pipe.
                string output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                exitCode = process.ExitCode;
                return output;
            }
        }

        static void Write(string path, params string[] lines)
        {
            // Creates missing parent folders first, so deep config paths can be written in one
            // call; WriteAllLines ends every line with a newline.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllLines(path, lines);
        }

        /// <summary>
        /// Components are inserted verbatim, so a test can pass broken XML on purpose.
        /// </summary>
        static string AddOnXml(string name, string components)
        {
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?>\n<SimBase.Document Type=\"AddOnXml\" version=\"4,0\" id=\"add-on\">\n"
                + "<AddOn.Name>" + name + "</AddOn.Name>\n" + components + "</SimBase.Document>\n";
        }

        [Fact]
        public void Export_MergesSceneryCfgAndBothAddOnsCfgsInDrawingOrder()
        {
            string sim = Path.Combine(work, "sim"), mesh = Path.Combine(work, "Mesh"), airport = Path.Combine(work, "Airport"), old = Path.Combine(work, "Old");
            Directory.CreateDirectory(sim);
            // MineVex refuses to run unless the simulator executable sits in its working folder,
            // so a copy goes into sim.
            File.Copy(Path.Combine(Bin, "Prepar3d.exe"), Path.Combine(sim, "Prepar3d.exe"));
            Write(Path.Combine(Common, "Prepar3D V4", "scenery.cfg"), "[General]", "Title=FS World", "Clean_on_Exit=TRUE", "",
                "[Area.001]", "Title=Default Terrain", "Local=Scenery/World", "Layer=1", "Active=TRUE", "Required=TRUE", "",
                "[Area.002]", "Title=Propsets", "Local=Scenery/Props", "Layer=2", "Active=FALSE", "Required=FALSE");
            Write(Path.Combine(work, "config", "Lockheed Martin", "Prepar3D V4", "add-ons.cfg"), "[Package.0]", "Path=" + mesh, "Active=TRUE");
            // Lists Mesh again, inactive; the expected output keeps one Mesh entry, active, as the
            // user add-ons.cfg says.
            Write(Path.Combine(Common, "Prepar3D V4", "add-ons.cfg"), "[DiscoveryPath.0]", "Path=" + work, "[Package.0]", "Path=" + airport,
                "Title=Airport", "Active=TRUE", "[Package.1]", "Path=" + mesh, "Active=FALSE", "[Package.2]", "Path=" + old, "Active=FALSE");
            Write(Path.Combine(mesh, "add-on.xml"), AddOnXml("Mesh", "<AddOn.Component>\n<Category>Scenery</Category>\n<Path>" + mesh
                + "</Path>\n<Name>Mesh</Name>\n<Layer>1</Layer>\n</AddOn.Component>\n<AddOn.Component.Disabled>\n<Category>Scenery</Category>\n<Path>Coarse</Path>\n<Name>Coarse mesh</Name>\n</AddOn.Component.Disabled>\n"));
            // The mismatched tag case exercises the repair that AddOnXmlSanitizer performs.
            Write(Path.Combine(airport, "add-on.xml"), AddOnXml("Airport", "<AddOn.Component>\n<category>Scenery</CATEGORY>\n<Path>scenery</Path>\n<Name>Airport buildings</Name>\n</AddOn.Component>\n"));
            // An empty .bgl in scenery makes the export point Local at the package folder itself,
            // as the unit test on trimming shows.
            Write(Path.Combine(airport, "scenery", "airport.bgl"), "");
            // This component has no Name, so its title becomes its Path, Town.
            Write(Path.Combine(old, "add-on.xml"), AddOnXml("Old", "<AddOn.Component>\n<Category>Scenery</Category>\n<Path>Town</Path>\n</AddOn.Component>\n"));

            Run(sim, "merged.cfg", out int exitCode);

            Assert.Equal(0, exitCode);
            // Worked trace: Mesh (layer 1, add-on) sorts before Default Terrain (layer 1,
            // scenery.cfg). Layers are then renumbered 1 to 6. Coarse mesh comes from a disabled
            // component and Town from an inactive package, so both are Active=FALSE. Relative
            // paths are joined to their package folder. The text ends with a blank line.
            Assert.Equal(string.Join("\n", "[General]", "Title=FS World", "Clean_on_Exit=TRUE", "",
                "[Area.001]", "Title=Mesh", "Local=" + mesh, "Layer=1", "Active=TRUE", "Required=FALSE", "",
                "[Area.002]", "Title=Default Terrain", "Local=Scenery/World", "Layer=2", "Active=TRUE", "Required=TRUE", "",
                "[Area.003]", "Title=Propsets", "Local=Scenery/Props", "Layer=3", "Active=FALSE", "Required=FALSE", "",
                "[Area.004]", "Title=Coarse mesh", "Local=" + mesh + "/Coarse", "Layer=4", "Active=FALSE", "Required=FALSE", "",
                "[Area.005]", "Title=Airport buildings", "Local=" + airport, "Layer=5", "Active=TRUE", "Required=FALSE", "",
                "[Area.006]", "Title=Town", "Local=" + old + "/Town", "Layer=6", "Active=FALSE", "Required=FALSE", "", ""),
                File.ReadAllText(Path.Combine(sim, "merged.cfg")));
        }

        [Fact]
        public void Export_FailsAndWritesNothing_WhenADescriptorCannotBeRead()
        {
            string sim = Path.Combine(work, "sim"), mesh = Path.Combine(work, "Mesh");
            Directory.CreateDirectory(sim);
            File.Copy(Path.Combine(Bin, "Prepar3d.exe"), Path.Combine(sim, "Prepar3d.exe"));
            Write(Path.Combine(Common, "Prepar3D V4", "scenery.cfg"), "[Area.001]", "Title=Default Terrain", "Local=Scenery/World", "Layer=1");
            Write(Path.Combine(work, "config", "Lockheed Martin", "Prepar3D V4", "add-ons.cfg"), "[Package.0]", "Path=" + mesh, "Active=TRUE");
            // The descriptor stops after an open Path element, so it cannot be parsed.
            Write(Path.Combine(mesh, "add-on.xml"), AddOnXml("Mesh", "<AddOn.Component>\n<Category>Scenery</Category>\n<Path>" + mesh));

            Run(sim, "merged.cfg", out int exitCode);

            Assert.NotEqual(0, exitCode);
            // A failed read must leave no partial merged file behind.
            Assert.False(File.Exists(Path.Combine(sim, "merged.cfg")));
        }

        [Fact]
        public void Run_OutsideASimulatorFolder_PrintsItsMessage()
        {
            // No simulator executable is copied here, so the run must stop with its message.
            Directory.CreateDirectory(work);
            string output = Run(work, "", out int exitCode);
            // Exact match, including the single trailing newline.
            Assert.Equal("MineVex must be executed in the same directory where the Prepar3d.exe is.\n", output);
            Assert.False(File.Exists(Path.Combine(work, "MelbetraScenery.cfg")));
        }
    }
}
