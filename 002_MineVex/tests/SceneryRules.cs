/*
 * Calls the MineVex.Scenery types directly, with no child process, to pin down the rules the
 * export rests on. These are parsing a scenery.cfg section line by line, ordering sections,
 * writing one section back out, repairing tag case in add-on.xml files and rejecting an unknown
 * major version. Read builds a section and requires every line to be accepted. Export captures one
 * section's output as text with carriage returns removed, so expectations use only line feeds.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using MineVex.Scenery;
using Xunit;

namespace MineVex.Tests
{
    /// <summary>
    /// The rules that the export rests on.
    /// </summary>
    public class SceneryRules
    {
        static SceneryElement Read(params string[] lines)
        {
            var element = new SceneryElement(PARENT.SCENERYCFG, "[Area.001]");
            foreach (string line in lines)
            {
                // AddLine returns false only for a line that starts another section, as the last
                // assertion of the first test shows.
                Assert.True(element.AddLine(line));
            }
            return element;
        }

        static string Export(SceneryElement element, int index)
        {
            var stream = new MemoryStream();
            // Disposing the writer flushes it into the stream; ToArray still works after the
            // MemoryStream has been closed by that dispose.
            using (var writer = new StreamWriter(stream))
            {
                element.ExportToSceneryCfg(writer, index);
            }
            return Encoding.UTF8.GetString(stream.ToArray()).Replace("\r", "");
        }

        [Fact]
        public void AddLine_ReadsASection_LocalBeforeRemoteBeforeTextureId()
        {
            // Local wins over Remote and Texture_ID, so Texture_ID stays null, and Required parses
            // lowercase false.
            var local = Read("Title=Airport", "Remote=http://tiles", "Local=Scenery/Airport", "Texture_ID=7", "Layer=12", "Active=TRUE", "Required=false");
            Assert.Equal("Scenery/Airport", local.Local);
            Assert.Null(local.Texture_ID);
            Assert.Equal(12, local.Layer);
            Assert.True(local.Active);
            Assert.False(local.Required);
            // Remote alone fills Local, and a line starting with // that contains brackets is not
            // taken as a header.
            Assert.Equal("http://tiles", Read("Remote=http://tiles", "//[not a header]").Local);
            Assert.Equal("7", Read("Texture_ID=7").Texture_ID);
            // A section without a Layer line gets -1.
            Assert.Equal(-1, Read("Title=No layer").Layer);
            Assert.False(local.AddLine("[Area.002]"));
        }

        [Fact]
        public void Sort_PutsLowerLayersFirst_AddOnEntriesBeforeSceneryCfgAndInPackageAndComponentOrder()
        {
            var first = new AddonPackage(PACKTYPE.AUTODISCOVER, null, 0);
            var second = new AddonPackage(PACKTYPE.INSTALLED, null, 1);
            // Builds sections carrying only the fields the ordering reads: parent, layer, package
            // and component index.
            Func<string, PARENT, int, AddonPackage, int, SceneryElement> make = (title, parent, layer, package, component) =>
                new SceneryElement(parent, title) { Title = title, Layer = layer, packageRef = package, componentRef = new AddonComponent { index = component } };
            var sections = new List<SceneryElement>
            {
                make("cfg5", PARENT.SCENERYCFG, 5, null, 0),
                make("second1", PARENT.ADDONXML, 5, second, 1),
                make("first2", PARENT.ADDONXML, 5, first, 2),
                make("first1", PARENT.ADDONXML, 5, first, 1),
                make("cfg2", PARENT.SCENERYCFG, 2, null, 0),
            };
            sections.Sort();
            // Trace: cfg2 (layer 2) leads; at layer 5, add-on entries precede cfg5, package 0
            // precedes package 1, and component 1 precedes component 2.
            Assert.Equal(new[] { "cfg2", "first1", "first2", "second1", "cfg5" }, sections.Select(s => s.Title));
        }

        [Fact]
        public void ExportToSceneryCfg_CopiesGeneral_TrimsASceneryFolderWithBgl_AndFollowsThePackagesActivity()
        {
            var general = new SceneryElement(PARENT.SCENERYCFG, "[General]");
            general.AddLine("Title=FS World");
            general.AddLine("Clean_on_Exit=TRUE");
            // General is copied line for line, with no blank line after it and no layer
            // renumbering.
            Assert.Equal("[General]\nTitle=FS World\nClean_on_Exit=TRUE\n", Export(general, 0));

            string folder = Path.Combine(Path.GetTempPath(), "minevex-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(folder, "With", "scenery"));
            Directory.CreateDirectory(Path.Combine(folder, "Without", "scenery"));
            // Only With holds a .bgl; the scenery folder under Without stays empty.
            File.WriteAllText(Path.Combine(folder, "With", "scenery", "a.bgl"), "");
            try
            {
                var inactive = new AddonPackage(PACKTYPE.INSTALLED, null, 0) { Path = Path.Combine(folder, "With"), Active = false };
                var active = new AddonPackage(PACKTYPE.INSTALLED, null, 1) { Path = Path.Combine(folder, "Without"), Active = true };
                var trimmed = new SceneryElement(PARENT.ADDONXML, "With") { Title = "With", Local = "scenery", Active = true, packageRef = inactive };
                var kept = new SceneryElement(PARENT.ADDONXML, "Without") { Title = "Without", Local = "scenery", Active = true, packageRef = active };
                // Index 7 gives header Area.007 and Layer=7. Local is trimmed to the package
                // folder because scenery holds a .bgl. Active is FALSE because the package is
                // inactive, though the section says true.
                Assert.Equal("[Area.007]\nTitle=With\nLocal=" + Path.Combine(folder, "With") + "\nLayer=7\nActive=FALSE\nRequired=FALSE\n\n", Export(trimmed, 7));
                // Without a .bgl the relative Local is joined onto the package path; 42 pads to
                // Area.042.
                Assert.Equal("[Area.042]\nTitle=Without\nLocal=" + Path.Combine(folder, "Without", "scenery") + "\nLayer=42\nActive=TRUE\nRequired=FALSE\n\n", Export(kept, 42));
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        [Fact]
        public void SanitizeFile_RepairsTagCase_AndLeavesACorrectFileAlone()
        {
            string broken = Path.GetTempFileName(), correct = Path.GetTempFileName();
            File.WriteAllText(broken, "<category>Scenery</CATEGORY><path>x</path><LAYER>3</layer>\n");
            File.WriteAllText(correct, "<Name>A</Name>");
            var sanitizer = new AddOnXmlSanitizer();
            // UTF8Encoding(false) writes no byte order mark, so the read-back text compares
            // exactly.
            sanitizer.SanitizeFile(broken, new UTF8Encoding(false));
            sanitizer.SanitizeFile(correct, new UTF8Encoding(false));
            Assert.Equal("<Category>Scenery</Category><Path>x</Path><Layer>3</Layer>\n", File.ReadAllText(broken));
            // A file whose tags already match is left unchanged.
            Assert.Equal("<Name>A</Name>", File.ReadAllText(correct));
        }

        [Fact]
        public void ExportScenery_ReturnsMinusOneForAnUnknownMajorVersion()
        {
            string file = Path.Combine(Path.GetTempPath(), "minevex-" + Guid.NewGuid().ToString("N") + ".cfg");
            // Major version 6 is not handled, so the export returns -1 and creates no file.
            Assert.Equal(-1, Exporter.Instance.ExportScenery(6, file));
            Assert.False(File.Exists(file));
        }
    }
}
