/*
 * Reads and writes one DiscoveryPath section. AddLine takes the section's lines until the next
 * header and stores Path, Active, Title and Type as text. WriteToAddonsCfg writes them back under
 * a numbered header taken from the caller's index.
 */
using System;
using System.IO;

namespace MineVex {
    /**
     * This class models a DiscoveryPath section of the add-ons config file.
     */
    public class DiscoveryPath {

        // these properties are read from addons.cfg
        public String Title;         // read from config file
        public String Path;          // absolute path
        public String Type;
        public String Active;

        public bool AddLine(String line) {
            if (line == null || (!line.Trim().StartsWith("//") && line.StartsWith("["))) { // stop at the next section
                return false;
            }
            // Every value splits on all '=' signs and keeps only the second piece, so 'Title=A=B'
            // stores 'A'. A key line without '=' throws.
            if (line.ToLower().StartsWith("Path".ToLower())) {
                Path = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Active".ToLower())) {
                // Active is kept as raw text rather than a bool, so the value read is written back
                // unchanged in the same case.
                Active = line.Split('=')[1].Trim();
            }

            if (line.ToLower().StartsWith("Title".ToLower())) {
                Title = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Type".ToLower())) {
                Type = line.Split('=')[1].Trim();
            }
            return true;

        }

        public void WriteToAddonsCfg(StreamWriter writer, int index) {
            writer.WriteLine("[DiscoveryPath." + index + "]");
            writer.WriteLine("Path=" + Path);
            if (Title != null && Title.Length > 0) {
                writer.WriteLine("Title=" + Title);
            }
            if (Type != null && Type.Length > 0) {
                writer.WriteLine("Type=" + Type);
            }
            // Active is written only when a value was read. Path is always written, even when
            // null.
            if (Active != null) {
                writer.WriteLine("Active=" + Active);
            }

        }

    }

}
