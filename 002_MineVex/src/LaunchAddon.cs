/*
 * Maps one Launch.Addon XML entry's Name, Disabled and Path elements. The lower-case path field is
 * not serialized.
 */
using System.Xml.Serialization;

namespace MineVex {
    public class LaunchAddon {

        [XmlElement(ElementName = "Name")]
        public string Name;
        [XmlElement(ElementName = "Disabled")]
        public string Disabled;
        [XmlElement(ElementName = "Path")]
        public string Path;

        [XmlIgnore]
        public string path;

    }
}
