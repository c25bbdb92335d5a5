using System;
using System.Collections.Generic;

namespace MineVex {

    /// <summary>
    /// A named group of scenery entries with references to other groups.
    /// </summary>
    public class SceneryGroup : IComparable<SceneryGroup> {
        public string description;
        public List<SceneryGroupElement> elements;
        public List<string> groupRefs;
        public List<GroupReference> groupReferences;
        public bool active;
        public bool disabled;

        public int CompareTo(SceneryGroup other) {
            // Sorted by description; when either is null the result is -1 each time, so the order
            // is not consistent.
            if (description != null && other.description != null) {
                return description.CompareTo(other.description);
            } else {
                return -1;
            }
        }

        public override string ToString() {
            return description;
        }


    }

}
