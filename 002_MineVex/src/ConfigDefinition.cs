using System.Collections.Generic;

namespace MineVex {
    /// <summary>
    /// A title plus an ordered list of parameter names that are added after construction.
    /// </summary>
    public class ConfigDefinition {

        public string title;
        public List<string> parameters;

        /**
         * Define a title, all other parameters are added afterwards.
         */
        public ConfigDefinition(string title) {
            this.title = title;
            parameters = new List<string>();
        }

    }

}
