/*
 * Represents one component entry from an add-on XML file. Its string fields are mapped by
 * XmlSerializer, while the links and indexes are kept out of the XML. Components sort by index,
 * and IsPathOK checks whether Path resolves to something on disk.
 */
using System;
using System.Xml.Serialization;
using System.IO;

namespace MineVex {

    public class AddonComponent : IComparable<AddonComponent> {

        [XmlElement(ElementName = "Category")]
        public string Category;
        [XmlElement(ElementName = "Path")]
        public string Path;
        [XmlElement(ElementName = "Name")]
        public string Name;
        [XmlElement(ElementName = "Type")]
        public string Type;
        [XmlElement(ElementName = "Layer")]
        public string Layer;
        [XmlElement(ElementName = "CommandLine")]
        public string CommandLine;
        [XmlElement(ElementName = "DLLType")]
        public string DLLType;
        [XmlElement(ElementName = "DLLStartName")]
        public string DLLStartName;
        [XmlElement(ElementName = "DLLStopName")]
        public string DLLStopName;
        [XmlElement(ElementName = "NewConsole")]
        public string NewConsole;

        [XmlIgnore]
        public AddonPackage package;
        [XmlIgnore]
        public SceneryElement eleRef;
        [XmlIgnore]
        public int index;
        [XmlIgnore]
	    public int configIndex;
        [XmlIgnore]
        public bool active;

        /// <summary>
        /// Sorting uses index, not configIndex.
        /// </summary>
        int IComparable<AddonComponent>.CompareTo(AddonComponent other) {
            return index.CompareTo(other.index);
        }

        /**
         * Is the path in the xml pointing to an existing file?
         */
        public bool IsPathOK(string PathToSimulator) {
            if(Path == null) {
                return false;
            }
            bool isPathOk = false;
            // The outer catch turns any error raised while building the path into a false result.
            try {
                String path = "";
                // The base is chosen in this order. With a package whose XML is loaded, Path is
                // taken relative to the package Path. Otherwise a relative Path is joined to
                // PathToSimulator, and otherwise a rooted Path is used as is. For example, package
                // Path 'C:\A' and Path 'scenery' give 'C:\A\scenery'.
                if(package != null && package.addonXml != null) {
                    // If the chosen base is null, path stays empty, the existence check below
                    // throws, and the result is false.
                    if(package.Path != null) {
                        path = System.IO.Path.Combine(package.Path, Path);
                    }
                }
                // relative path?
                else if (!System.IO.Path.IsPathRooted(Path)) {
                    if (PathToSimulator != null) {
                        path = System.IO.Path.Combine(PathToSimulator, Path);
                    }
                }
                else {
                    path = Path;
                }

                try {
                    // GetAttributes succeeds for both files and directories, so either counts as
                    // existing. Any exception leaves the result false.
                    File.GetAttributes(path);
                    isPathOk = true;
                }
                catch {

                }
            } catch {

            }

            return isPathOk;
        }

    }

}
