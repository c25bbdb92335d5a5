/*
 * Maps a SimBase.Document XML file holding a description, a file name and a list of Launch.Addon
 * entries onto fields through XmlSerializer. The lower-case path field is kept out of the XML.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace MineVex {
    [XmlRoot(ElementName = "SimBase.Document")]
    public class ConfigXml {

        [XmlAttribute(AttributeName = "Type")]
        public string type = "AddOnXml";
        [XmlAttribute(AttributeName = "version")]
        public string version = "4,0";
        [XmlElement(ElementName = "Descr")]
        public string Descr;
        [XmlElement(ElementName = "Filename")]
        public string Filename;
        [XmlAttribute(AttributeName = "id")]
        public string id;

        [XmlElement(ElementName = "Launch.Addon")]
        public List<LaunchAddon> components;

        [XmlIgnore]
        public string path;

    }

}
