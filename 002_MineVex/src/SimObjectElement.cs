/*
 * Reads and writes one entry of simobjects.cfg. AddLine collects a section's lines and picks out
 * Title, Path, Active and Required. WriteToSimObjectsCfg writes those four back under a numbered
 * Entry header. Accepted raw lines are kept in body, and elements sort by Package.
 */
using System;
using System.IO;
using System.Collections.Generic;

namespace MineVex {

    /**
     * This is the entry element for the simobjects.cfg file.
     */
    public class SimObjectElement : IComparable<SimObjectElement> {

        public PARENT parent;
        public string Package;
        // these are read from the config file
        public string Title;
        public string Path;             // relative path
        public bool Active;
        public bool Required;

        // links back to config file
        public AddonPackage packageRef;
        public AddonComponent componentRef;

        /// <summary>
        /// Collects every accepted line in order, including comments and unknown keys. No method of
        /// this class reads it back.
        /// </summary>
        private List<string> body = new List<string>();

        public SimObjectElement(PARENT parent, String package) {
            this.parent = parent;
            this.Package = package;
        }

        /// <summary>
        /// Returns false on null or on a non-comment line starting with '[', which ends the
        /// section; that line is not stored.
        /// </summary>
        public bool AddLine(string line) {
            if (line == null || (!line.Trim().StartsWith("//") && line.StartsWith("["))) { // stop at the next section
                return false;
            }
            body.Add(line);
            // Keys match by case-insensitive prefix. A value keeps only the text between the first
            // and second '=', and a key line without '=' throws IndexOutOfRangeException.
            if (line.ToLower().StartsWith("Title".ToLower())) {
                Title = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Path".ToLower())) {
                Path = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Active".ToLower())) {
                String rem = line.Split('=')[1].Trim();
                // Values starting with 'true' in any case set true. Anything else, including an
                // empty value, sets false.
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
            return true;
        }

        int IComparable<SimObjectElement>.CompareTo(SimObjectElement other) {
            // Orders by Package with culture-sensitive string comparison. A null Package on this
            // element throws.
            return Package.CompareTo(other.Package);
        }

        // writes the config file contents for normal simobjects.cfg
        public void WriteToSimObjectsCfg(StreamWriter writer, int index) {

            // Only Title, Path, Active and Required are written, so other lines kept in body are
            // dropped. A null Title or Path is written as an empty value.
            writer.WriteLine("[Entry." + index + "]");
            writer.WriteLine("Title=" + Title);

            writer.WriteLine("Path=" + Path);

            // Booleans are written in upper case, which AddLine reads back as the same values.
            writer.WriteLine("Active=" + (Active ? "TRUE" : "FALSE"));
            writer.WriteLine("Required=" + (Required ? "TRUE" : "FALSE"));


        }

    }
}
