/*
 * Holds one add-ons config file in memory: its name, the text encoding to use, and the package and
 * discovery-path sections read from it. Both lists start empty.
 */
using System.Collections.Generic;
using System.Text;

namespace MineVex {
    public class AddOnConfig {
        public string filename;

        public List<AddonPackage> packages;
        public List<DiscoveryPath> discoveryPaths;

        public Encoding fileEncoding;

        public AddOnConfig(string filename, Encoding fileEncoding) {
            this.filename = filename;
            this.fileEncoding = fileEncoding;
            this.packages = new List<AddonPackage>();
            this.discoveryPaths = new List<DiscoveryPath>();
        }
    }
}
