/*
 * Identifies a scenery entry inside a group by Title and Local. Equality goes through the combined
 * Key, and sorting goes by layer and then by title.
 */
using System;
using System.Xml.Serialization;

namespace MineVex {

    public class SceneryGroupElement : IComparable<SceneryGroupElement> {

        public string Title;
        public string Local;
        public bool disabled;

        [XmlIgnore]
        public int Layer;
        [XmlIgnore]
        public SceneryElement elementRef;

        public String Key {
            get {
                // Missing parts become 'Empty', so Title 'X' with a null Local gives 'X|Empty'.
                return (Title != null ? Title : "Empty") + "|" + (Local != null ? Local : "Empty");
            }
        }

        public override string ToString() {
            return Title;
        }

        public bool Equals(SceneryGroupElement other) {
            return Key.Equals(other.Key);
        }

        int IComparable<SceneryGroupElement>.CompareTo(SceneryGroupElement other) {
            if (Layer == other.Layer) {
                return Title.CompareTo(other.Title);
            }
            else {
                // Higher layers sort first, so layers 5 and 2 order as 5, 2. Equal layers fall
                // back to Title order, which throws if this element's Title is null.
                return -1 * Layer.CompareTo(other.Layer);
            }
        }

    }

}
