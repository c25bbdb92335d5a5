/*
 * Describes a titled group of scenery elements, with references to other groups, and sorts groups
 * by their description.
 */
using System;
using System.Collections.Generic;

namespace MineVex {

    public class SceneryGroup : IComparable<SceneryGroup> {
        public string description;
        public List<SceneryGroupElement> elements;
        public List<string> groupRefs;
        public List<GroupReference> groupReferences;
        public bool active;
        public bool disabled;

        public int CompareTo(SceneryGroup other) {
            // Sorted by description; a group without one sorts before those that have one.
            if (description != null && other.description != null) {
                return description.CompareTo(other.description);
            } else {
                // When either description is null, String.Compare puts null before any string, and
                // two nulls compare as equal.
                return String.Compare(description, other.description);
            }
        }

        public override string ToString() {
            return description;
        }


    }

}
