using MineVex.Scenery;
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace MineVex
{
    /// <summary>
    /// Singleton class for exporting a combined "scenery.cfg" file.  The exported file should make the 
    /// Prepar3D simulator draw the scenery in the same order as entries show up in the Prepar3D's Add-On Manager.
    /// No file output should be created, unless the "ExportScenery" function is called with a "filename."
    /// </summary>
    public class Exporter
    {
        #region Singleton Instance
        /// <summary>
        /// This is the singleton instance of the scenery exporter.
        /// </summary>
        private static Exporter instance;

        /// <summary>
        /// This is the configuration file class that stores the list of scenery entries.
        /// </summary>
        public AddOnConfig sceneryCfg;

        /// <summary>
        /// For internal usage.
        /// </summary>
        public string SimulatorVersion;
        /// <summary>
        /// For internal usage.
        /// </summary>
        public string Prepar3DVersion;
        /// <summary>
        /// For internal usage.
        /// </summary>
        public string Prepar3DAutoDiscoverPath;

        /// <summary>
        /// If there is an exported version of the scenery object, this 
        /// gets automatically initialized.
        /// </summary>
        public static Exporter Instance
        {
            // Created on the first access and then reused, so the lists and the layer counters
            // stay on this one object between exports.
            get { 
                if (instance == null)
                {
                    instance = new Exporter();
                }
                return Exporter.instance; 
            }
        }
        #endregion

        /// <summary>
        /// This is the internal list of scenery entries.
        /// </summary>
        public List<SceneryElement> sections = new List<SceneryElement>();

        /// <summary>
        /// This is the list of configuration files on this PC.  And the add-ons stored 
        /// inside of each configuration file.
        /// </summary>
        public List<AddOnConfig> configfiles = new List<AddOnConfig>();


        /// <summary>
        /// This class performs textual filtering of the add-on.XML files.
        /// </summary>
        private AddOnXmlSanitizer sanitizer = new AddOnXmlSanitizer();

        /// <summary>
        /// The highest layer number found so far.
        /// </summary>
        public int maxLayer = -1;
        /// <summary>
        /// The highest layer number from the sceneryCfg.
        /// </summary>
        public int maxSceneryCfgLayer = -1;

        /// <summary>
        /// This is the internal constructor.
        /// </summary>
        Exporter() { }

        /// <summary>
        /// Export the combined scenery.cfg file to disk.
        /// </summary>
        /// <param name="P3DMajorVersion">3, 4, or 5 (integer major version number of Prepar3D).</param>
        /// <param name="fileName">Full path of the file name to export to.</param>
        /// <returns>0 for success, -1 for error.</returns>
        public int ExportScenery(int P3DMajorVersion, string fileName)
        {
            // Only major versions 3, 4 and 5 set the folder names; any other value returns -1
            // before any file is read or written.
            bool success = false;
            if (P3DMajorVersion == 3)
            {
                SimulatorVersion = "V3";
                Prepar3DVersion = "Prepar3D V3";
                Prepar3DAutoDiscoverPath = "Prepar3D v3 Add-ons";
                success = true;
            }
            if (P3DMajorVersion == 4)
            {
                SimulatorVersion = "V4";
                Prepar3DVersion = "Prepar3D V4";
                Prepar3DAutoDiscoverPath = "Prepar3D v4 Add-ons";
                success = true;
            }
            if (P3DMajorVersion == 5)
            {
                SimulatorVersion = "V5";
                Prepar3DVersion = "Prepar3D V5";
                Prepar3DAutoDiscoverPath = "Prepar3D v5 Add-ons";
                success = true;
            }
            if (success)
            {
                try
                {
                    // A failure while reading throws out of ReadSceneryCfgs, so no file is written
                    // and -1 is returned.
                    ReadSceneryCfgs(true);
                    // Uses SceneryElement's own comparison; the Layer values read from the files
                    // matter here only as far as that comparison uses them.
                    sections.Sort();
                    // Overwrites any existing file and writes in the system's ANSI code page,
                    // whatever encoding the source files had.
                    using (StreamWriter sw = new StreamWriter(fileName, false, Encoding.Default))
                    {
                        // Each entry is given its position in the sorted list, starting at 0,
                        // rather than the layer it was read with; entries read with layers 5, 12
                        // and 40 are passed 0, 1 and 2.
                        int layer = 0;
                        for (int i = 0; i < sections.Count; i++)
                        {
                            sections[i].ExportToSceneryCfg(sw, layer++);
                        }
                    }
                    return 0;
                }
                catch
                {
                }
            }
            // Also reached when reading fails, or when writing fails, in which case the file may
            // already be partly written.
            return -1;
        }

        /// <summary>
        /// Read the scenery cfg files from the appropriate locations, and populate the internal
        /// configuration list.
        /// <para>Files look for:</para>
        /// <para>add-ons.cfg - legacy AutoDiscover mechanism file.</para>
        /// <para>add-on.xml - modern scenery software location.</para>
        /// </summary>
        /// <param name="noGui"></param>
        private void ReadSceneryCfgs(bool noGui)
        {
            string fullname = "";

            try
            {
                // Cleared so that a repeated export does not list entries twice.
                sections.Clear();
                configfiles.Clear();

                // 
                // look for the scenery.cfg file.
                //
                fullname = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                    + Path.DirectorySeparatorChar
                    + "Lockheed Martin" + Path.DirectorySeparatorChar + Prepar3DVersion + Path.DirectorySeparatorChar + "scenery.cfg";
                // GetEncoding falls back to the default encoding for a missing file, but the
                // reader below then throws, so a missing scenery.cfg fails the export.
                sceneryCfg = new AddOnConfig(fullname, GetEncoding(fullname));

                // open all [xxxx] sections.
                using (StreamReader s = new StreamReader(sceneryCfg.filename, sceneryCfg.fileEncoding, true))
                {
                    string line = s.ReadLine();
                    while (line != null)
                    {
                        // When a section ends because AddLine rejects a line, that line is kept in
                        // "line" and checked again as the possible start of the next section;
                        // "read" stops it from being skipped. Lines before the first "[" header
                        // are ignored.
                        bool read = true;
                        if ((line != null) && (line.Trim().StartsWith("[")))
                        {
                            SceneryElement d = new SceneryElement(PARENT.SCENERYCFG, line);
                            while ((line = s.ReadLine()) != null)
                            {
                                if (!d.AddLine(line))
                                {
                                    if (d.Title == null)
                                    {
                                        d.Title = d.Local;
                                    }
                                    sections.Add(d);
                                    read = false;
                                    break;
                                }
                            }
                            // The last section in the file ends at end of file rather than at a
                            // rejected line, so it has to be added here.
                            if (line == null)
                            {
                                if (d.Title == null)
                                {
                                    d.Title = d.Local;
                                }
                                sections.Add(d);
                            }
                        }
                        if (read)
                        {
                            line = s.ReadLine();
                        }
                    }
                }
                // New add-on components without a layer are numbered above the highest layer found
                // here.
                foreach (SceneryElement a in sections)
                {
                    if (a.Layer > maxLayer)
                    {
                        maxLayer = a.Layer;
                    }
                    if (a.Layer > maxSceneryCfgLayer)
                    {
                        maxSceneryCfgLayer = a.Layer;
                    }
                }

                // 
                // add discovery add-on.cfg file from ApplicationData
                // this folder is where the AutoDiscover program checks for scenery.
                //
                fullname = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                    + Path.DirectorySeparatorChar
                    + "Lockheed Martin" + Path.DirectorySeparatorChar + Prepar3DVersion + Path.DirectorySeparatorChar + "add-ons.cfg";
                // This config is always added, even when the file does not exist, so
                // configfiles[0] is this AutoDiscover file and configfiles[1] the Add-On Manager
                // file; configIndex below relies on that order.
                AddOnConfig config = new AddOnConfig(fullname, GetEncoding(fullname));
                if (File.Exists(fullname))
                {
                    using (StreamReader s = new StreamReader(config.filename, config.fileEncoding, true))
                    {
                        int packIndex = 0;
                        string line = s.ReadLine();
                        while (line != null)
                        {
                            bool read = true;
                            // In this file any "[" header starts a package, numbered in file order
                            // from 0.
                            if ((line != null) && (line.Trim().StartsWith("[")))
                            {
                                AddonPackage p = new AddonPackage(PACKTYPE.AUTODISCOVER, config, packIndex++);
                                while ((line = s.ReadLine()) != null)
                                {
                                    if (!p.AddLine(line))
                                    {
                                        DirectoryInfo di = new DirectoryInfo(p.Path);
                                        p.name = di.Name;
                                        config.packages.Add(p);
                                        read = false;
                                        break;
                                    }
                                }
                                if (line == null)
                                {
                                    DirectoryInfo di = new DirectoryInfo(p.Path);
                                    p.name = di.Name;
                                    config.packages.Add(p);
                                }
                            }
                            if (read)
                            {
                                line = s.ReadLine();
                            }
                        }
                    }
                }
                // Duplicates are matched by exact, case-sensitive path text, and the first
                // occurrence is kept. "uniq" is carried over to the second file, so a path already
                // listed here is dropped from that file.
                List<string> uniq = new List<string>();
                List<AddonPackage> remove = new List<AddonPackage>();
                foreach (AddonPackage p in config.packages)
                {
                    if (uniq.Contains(p.Path))
                    {
                        remove.Add(p);
                    }
                    else
                    {
                        uniq.Add(p.Path);
                    }
                }
                foreach (AddonPackage p in remove)
                {
                    config.packages.Remove(p);
                }
                // Cleared so that the second removal pass holds only the second file's duplicates.
                remove.Clear();
                configfiles.Add(config);

                // 
                // add add-ons.cfg file from CommonApplicationData
                // this folder is where the Add-On Manager program checks for scenery.
                //
                fullname = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                    + Path.DirectorySeparatorChar
                    + "Lockheed Martin" + Path.DirectorySeparatorChar + Prepar3DVersion + Path.DirectorySeparatorChar + "add-ons.cfg";
                config = new AddOnConfig(fullname, GetEncoding(fullname));
                if (File.Exists(fullname))
                {
                    using (StreamReader s = new StreamReader(config.filename, config.fileEncoding, true))
                    {
                        int packIndex = 0;
                        string line = s.ReadLine();
                        while (line != null)
                        {
                            bool read = true;
                            // Only "[Package" and "[DiscoveryPath" headers are recognised, in any
                            // letter case; lines of other sections are read past one at a time.
                            if ((line != null) && (line.Trim().ToLower().StartsWith("[Package".ToLower())))
                            {
                                AddonPackage p = new AddonPackage(PACKTYPE.INSTALLED, config, packIndex++);
                                while ((line = s.ReadLine()) != null)
                                {
                                    if (!p.AddLine(line))
                                    {
                                        // The package title is preferred as the name, and the
                                        // folder name is used only when no title was given.
                                        if (p.Title == null)
                                        {
                                            DirectoryInfo di = new DirectoryInfo(p.Path);
                                            p.name = di.Name;
                                        }
                                        else
                                        {
                                            p.name = p.Title;
                                        }
                                        config.packages.Add(p);
                                        read = false;
                                        break;
                                    }
                                }
                                if (line == null)
                                {
                                    if (p.Title == null)
                                    {
                                        DirectoryInfo di = new DirectoryInfo(p.Path);
                                        p.name = di.Name;
                                    }
                                    else
                                    {
                                        p.name = p.Title;
                                    }
                                    config.packages.Add(p);
                                }
                            }
                            // Not an "else if", so a package section that ends on a
                            // "[DiscoveryPath" header is handled in the same pass without losing
                            // that line.
                            if ((line != null) && (line.Trim().ToLower().StartsWith("[DiscoveryPath".ToLower())))
                            {
                                DiscoveryPath p = new DiscoveryPath();
                                while ((line = s.ReadLine()) != null)
                                {
                                    if (!p.AddLine(line))
                                    {
                                        config.discoveryPaths.Add(p);
                                        read = false;
                                        break;
                                    }
                                }
                                if (line == null)
                                {
                                    config.discoveryPaths.Add(p);
                                }
                            }
                            if (read)
                            {
                                line = s.ReadLine();
                            }
                        }
                    }
                }
                // Because "uniq" already holds the AutoDiscover paths, a package listed in both
                // files keeps its AutoDiscover entry.
                foreach (AddonPackage p in config.packages)
                {
                    if (uniq.Contains(p.Path))
                    {
                        remove.Add(p);
                    }
                    else
                    {
                        uniq.Add(p.Path);
                    }
                }
                foreach (AddonPackage p in remove)
                {
                    config.packages.Remove(p);
                }
                configfiles.Add(config);

                //
                // open add-on config packages from add-ons.cfg file.
                //
                int fileCount = 0;
                foreach (AddOnConfig f in configfiles)
                {
                    // Packages without an add-on.xml are collected and removed after the loop,
                    // because removing them while enumerating f.packages would throw.
                    List<AddonPackage> badPackages = new List<AddonPackage>();
                    foreach (AddonPackage p in f.packages)
                    {
                        fullname = Path.Combine(p.Path, "add-on.xml");
                        if (File.Exists(fullname))
                        {
                            Encoding xmlEncoding = GetEncoding(fullname);
                            // The file goes through the sanitizer before XmlSerializer reads it.
                            sanitizer.SanitizeFile(fullname, xmlEncoding);
                            XmlSerializer s = new XmlSerializer(typeof(AddOnXml));
                            using (StreamReader sr = new StreamReader(fullname))
                            {
                                // A file that fails to deserialize throws out of this method and
                                // fails the export.
                                p.addonXml = (AddOnXml)s.Deserialize(sr);
                                p.addonXml.package = p;
                                p.addonXml.path = fullname;
                                // A descriptor with no enabled components leaves this list null.
                                if (p.addonXml.components == null)
                                {
                                    p.addonXml.components = new List<AddonComponent>();
                                }
                                // One counter, starting at 1, is shared by enabled and disabled
                                // components, so disabled components are numbered after the
                                // enabled ones; with 3 enabled they start at 4.
                                int index = 1;
                                foreach (AddonComponent co in p.addonXml.components)
                                {
                                    co.package = p;
                                    co.index = index++;
                                    // 0 for the AutoDiscover file and 1 for the Add-On Manager
                                    // file.
                                    co.configIndex = fileCount;
                                    // Compared case-insensitively. Components of other categories
                                    // still get an index but produce no scenery entry.
                                    if (co.Category.ToLower().Equals("scenery"))
                                    {
                                        SceneryElement ele = new SceneryElement(PARENT.ADDONXML, p.addonXml.addonName);
                                        if (co.Name != null)
                                        {
                                            ele.Title = co.Name;
                                        }
                                        else
                                        {
                                            ele.Title = co.Path;
                                        }
                                        ele.packageRef = p;
                                        ele.componentRef = co;
                                        co.eleRef = ele;
                                        ele.Local = co.Path;
                                        // A component without a layer goes one above the highest
                                        // layer so far, so numbering follows processing order:
                                        // with maxLayer at 120 the next two get 121 and 122. A
                                        // layer that is not an integer throws and fails the
                                        // export.
                                        if (co.Layer == null)
                                        {
                                            ele.Layer = maxLayer + 1;
                                            maxLayer++;
                                        }
                                        else
                                        {
                                            ele.Layer = Int32.Parse(co.Layer);
                                        }
                                        ele.Active = true;
                                        ele.Required = p.Required;
                                        sections.Add(ele);
                                    }
                                }
                                foreach (AddonComponent co in p.addonXml.disabledComponents)
                                {
                                    co.package = p;
                                    co.index = index++;
                                    co.configIndex = fileCount;
                                    co.active = false;
                                    if (co.Category.ToLower().Equals("scenery"))
                                    {
                                        SceneryElement ele = new SceneryElement(PARENT.ADDONXML, p.addonXml.addonName);
                                        if (co.Name != null)
                                        {
                                            ele.Title = co.Name;
                                        }
                                        else
                                        {
                                            ele.Title = co.Path;
                                        }
                                        ele.packageRef = p;
                                        ele.componentRef = co;
                                        co.eleRef = ele;
                                        ele.Local = co.Path;
                                        if (co.Layer == null)
                                        {
                                            ele.Layer = maxLayer + 1;
                                            maxLayer++;
                                        }
                                        else
                                        {
                                            ele.Layer = Int32.Parse(co.Layer);
                                        }
                                        // Disabled components are still listed as entries, marked
                                        // inactive.
                                        ele.Active = false;
                                        ele.Required = p.Required;
                                        sections.Add(ele);
                                    }
                                }
                            }
                        }
                        else
                        {
                            badPackages.Add(p);
                        }
                    }
                    foreach (AddonPackage p in badPackages)
                    {
                        f.packages.Remove(p);
                    }
                    fileCount++;
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// This function reads the first four bytes of a text file.  Then decodes these
        /// bytes into an Encoding, which we can then use easily with the .NET-supplied
        /// file reading functionality.
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public Encoding GetEncoding(string filename)
        {
            // A missing file gets the system's ANSI code page, the same as a file without a
            // recognised byte order mark.
            if (!File.Exists(filename))
            {
                return Encoding.Default;
            }
            // Read the BOM
            var bom = new byte[4];
            using (var file = new FileStream(filename, FileMode.Open, FileAccess.Read))
            {
                // Bytes past the end of a file shorter than four bytes stay zero. The checks below
                // run in order and the first match wins.
                file.Read(bom, 0, 4);
            }

            // Analyze the BOM
            if (bom[0] == 0x2b && bom[1] == 0x2f && bom[2] == 0x76) return Encoding.UTF7;
            if (bom[0] == 0xef && bom[1] == 0xbb && bom[2] == 0xbf) return Encoding.UTF8;
            if (bom[0] == 0xff && bom[1] == 0xfe) return Encoding.Unicode; //UTF-16LE
            if (bom[0] == 0xfe && bom[1] == 0xff) return Encoding.BigEndianUnicode; //UTF-16BE
            if (bom[0] == 0 && bom[1] == 0 && bom[2] == 0xfe && bom[3] == 0xff) return new UTF32Encoding(true, true); //UTF-32BE
            return Encoding.Default;
        }
    }
}
