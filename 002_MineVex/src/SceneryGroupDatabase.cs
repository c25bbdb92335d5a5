/*
 * Holds a list of scenery groups, which stays null until it is assigned.
 */
using System.Collections.Generic;

namespace MineVex {
    public class SceneryGroupDatabase {
        public List<SceneryGroup> sceneryGroups;
    }
}
