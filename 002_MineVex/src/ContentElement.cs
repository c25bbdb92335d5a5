using System;
using System.Collections.Generic;
using System.IO;

namespace MineVex {

    /**
     * This is the entry element for the addon.cfg file.
     */
    public class ContentElement : IComparable<ContentElement> {

        // these are read from addon.cfg
        public string category;
        /// <summary>
        /// Package is the section name passed in by the caller.
        /// </summary>
        public string Package;
        // these are read from the config file
        public string Title;
        public string Path;             // relative path
        public string Type;
        public bool Active;
        public bool Required;

        // this identifies the config file
        public bool isUserCfg;

        // marks that something has been modified
        public bool changed;

        // links back to config file
        public AddonPackage packageRef;
        public AddonComponent componentRef;

        /// <summary>
        /// Raw lines of the section, including comments, in the order read.
        /// </summary>
        private List<string> body = new List<string>();

        public ContentElement(string category, string package, bool isUserCfg) {
            this.category = category;
            this.Package = package;
            this.isUserCfg = isUserCfg;
        }

        public bool AddLine(string line) {
            // Same section rule as the other parsers: an unquoted "[" ends the entry.
            if (line == null || (!line.Trim().StartsWith("//") && line.StartsWith("["))) { // stop at the next section
                return false;
            }
            body.Add(line);
            // Prefix matching is case-insensitive; "Type" also matches keys such as "TypeX". A key
            // without '=' throws.
            if (line.ToLower().StartsWith("Title".ToLower())) {
                Title = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Path".ToLower())) {
                Path = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Type".ToLower())) {
                Type = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Active".ToLower())) {
                String rem = line.Split('=')[1].Trim();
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

        int IComparable<ContentElement>.CompareTo(ContentElement other) {
            // Sorting throws NullReferenceException if this Path is null; a null other.Path sorts
            // first.
            return Path.CompareTo(other.Path);
        }

        public void WriteToCfg(StreamWriter writer, int index, String simulatorPath) {

            

            writer.WriteLine("[Entry." + index + "]");
            writer.WriteLine("Title=" + Title);

            // substract simulatorpath from Path parameter, since it is already in path, 
            // thereby getting back the relative path
            String rem = Path;
            // Example: with simulatorPath "C:\Sim\" the Path "C:\Sim\Addons\X" is written as
            // "Addons\X". The match is case-sensitive, and a null simulatorPath throws here
            // whenever Path is set.
            if (rem != null && rem.StartsWith(simulatorPath)) {
                rem = rem.Substring(simulatorPath.Length);
            }
            writer.WriteLine("Path=" + rem);

            // A null Type leaves the key out; an empty one is written as "Type=".
            if (Type != null) {
                writer.WriteLine("Type=" + Type);
            }

            writer.WriteLine("Active=" + (Active ? "TRUE" : "FALSE"));
            writer.WriteLine("Required=" + (Required ? "TRUE" : "FALSE"));


        }

    }
}
