/*
 * Models one Package section of the add-ons config. The caller feeds AddLine the section's lines
 * one at a time, and it fills Path, Title, Type, Active and Required by key. WriteToAddonsCfg
 * writes the same keys back in key=value form under a numbered header. Packages sort by the index
 * given to the constructor.
 */
using System;
using System.IO;

namespace MineVex {
    public class AddonPackage : IComparable<AddonPackage> {

        public PACKTYPE type;
        // these properties are read from addons.cfg
        public string name;
        public int index;
        public string Title;         // read from config file
        public string Path;          // absolute path
        public string Type;
        public bool Active;
        public bool Required;

        // this property is read from the xml file in the "Path" parameter
        public AddOnXml addonXml;

        // link back to config file
        public AddOnConfig configRef;

        public AddonPackage(PACKTYPE type, AddOnConfig configRef, int index) {
            this.type = type;
            this.configRef = configRef;
            this.index = index;
        }

        /// <summary>
        /// Returns false for null or for a non-comment line starting with '[', which tells the
        /// caller the section has ended. Every other line returns true, even when no key matches.
        /// </summary>
        public bool AddLine(String line) {
            if (line == null || (!line.Trim().StartsWith("//") && line.StartsWith("["))) { // stop at the next section
                return false;
            }
            // Keys are matched by case-insensitive prefix. A matching line with no '=' throws
            // IndexOutOfRangeException on the split.
            if (line.ToLower().StartsWith("Path".ToLower())) {
                // Splitting on every '=' keeps only the text between the first and second '=', so
                // 'Path=a=b' stores 'a'.
                Path = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Active".ToLower())) {
                String rem = line.Split('=')[1].Trim();
                // Any value starting with 'true' in any case, such as 'TRUE', counts as true.
                // Anything else, including an empty value, gives false.
                if (rem != null && rem.ToLower().StartsWith("true")) {
                    Active = true;
                }
                else {
                    Active = false;
                }
            }

            if (line.ToLower().StartsWith("Required".ToLower())) {
                String rem = line.Split('=')[1].Trim();
                if (rem != null && rem.ToLower().StartsWith("true")) {
                    Required = true;
                }
                else {
                    Required = false;
                }
            }
            if (line.ToLower().StartsWith("Title".ToLower())) {
                // The limit of 2 keeps any later '=' in the value, so 'Title=A=B' stores 'A=B'.
                Title = line.Split(new[] { '=' }, 2)[1].Trim();
            }
            if (line.ToLower().StartsWith("Type".ToLower())) {
                Type = line.Split(new[] { '=' }, 2)[1].Trim();
            }
            return true;

        }
        // writes the config file contents for normal Addon.cfg
        public void WriteToAddonsCfg(StreamWriter writer, int index) {


            // The section number comes from the caller's index argument, not from the stored index
            // field.
            writer.WriteLine("[Package." + index + "]");

            writer.WriteLine("Path=" + Path);
            // Title and Type are left out when null or empty. Path is always written, as 'Path='
            // when null.
            if (Title != null && Title.Length > 0) {
                writer.WriteLine("Title=" + Title);
            }
            if (Type != null && Type.Length > 0) {
                writer.WriteLine("Type=" + Type);
            }

            // Booleans are written in upper case, which the case-insensitive parse in AddLine
            // reads back as the same value.
            writer.WriteLine("Active=" + (Active ? "TRUE" : "FALSE"));
            writer.WriteLine("Required=" + (Required ? "TRUE" : "FALSE"));
        }

        /// <summary>
        /// Packages with index 3 and 1 sort as 1, 3. A null other throws.
        /// </summary>
        int IComparable<AddonPackage>.CompareTo(AddonPackage other) {
            return index.CompareTo(other.index);
        }

    }

}
