/*
 * Maps an add-on XML document with a SimBase.Document root onto fields through XmlSerializer
 * attributes. Repeated AddOn.Component and AddOn.Component.Disabled elements fill two separate
 * component lists.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace MineVex {

    [XmlRoot(ElementName = "SimBase.Document")]
    public class AddOnXml {

        [XmlAttribute(AttributeName = "Type")]
        public string type = "AddOnXml";
        [XmlAttribute(AttributeName = "version")]
        public string version = "4,0";
        [XmlAttribute(AttributeName = "id")]
        public string id = "add-on";

        [XmlElement(ElementName = "AddOn.Name")]
        public String addonName;
        [XmlElement(ElementName = "AddOn.Description")]
        public String addOnDescription;

        [XmlElement(ElementName = "AddOn.Component")]
        public List<AddonComponent> components;

        [XmlElement(ElementName = "AddOn.Component.Disabled")]
        public List<AddonComponent> disabledComponents;

        /// <summary>
        /// The serializer neither reads nor writes path and package, so they are set separately.
        /// </summary>
        [XmlIgnore]
        public string path;
        [XmlIgnore]
        public AddonPackage package;


        /// <summary>
        /// Returns addonName, which is null if the document had no AddOn.Name element.
        /// </summary>
        public override string ToString() {
            return addonName;
        }

    }

}
