using System;
using System.IO;
using System.Collections.Generic;

namespace MineVex {

    /**
     * This element models entries within the scenery.cfg, simconnect.xml and the addon.xml file.
     */
    public class SceneryElement : IComparable<SceneryElement> {

        // these properties are read from scenery.cfg
        public PARENT parent;
        /// <summary>
        /// Package holds the section name passed by the caller; any name containing "general" is
        /// exported as [General].
        /// </summary>
        public string Package;
        public string Title;         // read from config file
        public string Local;         // area can have url (online) or local (Scenery/*)
        public string Texture_ID;    // area can have texture id instead of url or local
        public bool Active;
        public bool Required;

        // these are directly restored from the file parse process, "-1" is marker, that there was no layer parameter present
        public int Layer;

        // this is a calculated attribute, shows how many scenery files were found for this package in the local path
        public int numFiles;

        // this is a calculated attribute, shows how much disk space the files occupy in MBytes
        public double sizeMbyte;

        // links back to config file
        public AddonPackage packageRef;
        public AddonComponent componentRef;

        // if path is OK and contains an index or addon.cfg file, then true, false otherwise
        private Boolean isPathOK;

        // path was successfull analysed
        public Boolean pathScanned;

        // this is the scenery directory path for indexing
        public String sceneryPath;

        private List<String> body = new List<string>();

        /// <summary>
        /// Starts with Layer -1 to mark "no layer parameter".
        /// </summary>
        public SceneryElement(PARENT parent, String package) {
            this.parent = parent;
            this.Package = package;
            this.Layer = -1;
        }

        public bool AddLine(String line) {
            if (line == null || (!line.Trim().StartsWith("//") && line.StartsWith("["))) { // stop at the next section
                return false;
            }
            body.Add(line);
            if (line.ToLower().StartsWith("Title".ToLower())) {
                Title = line.Split('=')[1].Trim();
            }
            if (line.ToLower().StartsWith("Local".ToLower())) {
                Local = line.Split('=')[1].Trim();
            }
            // Local takes priority: Remote only fills Local when no Local line came earlier, but a
            // later Local overrides it.
            if (line.ToLower().StartsWith("Remote".ToLower()) && Local == null) {    // online path, only set when "Local" was not set before
                Local = line.Split('=')[1].Trim();
            }
            // Texture_ID is skipped if Local or Remote came earlier in the section.
            if (line.ToLower().StartsWith("Texture_ID".ToLower()) && Local == null) {    // procedural layer, only set when "Local" was not set before
                Texture_ID = line.Split('=')[1].Trim();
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

            if (line.ToLower().StartsWith("Layer".ToLower())) {
                // A non-numeric Layer value throws FormatException and stops parsing.
                Layer = int.Parse(line.Split('=')[1].Trim());
            }

            return true;
        }

        // writes the config file contents for normal scenery.cfg
        public void ExportToSceneryCfg(StreamWriter writer, int index) {

            // The General section is copied back verbatim from the stored body lines; index is
            // ignored.
            if (Package.ToLower().Contains("general")) {
                writer.WriteLine("[General]");
                foreach (String s in body) {
                    writer.WriteLine(s);
                }
                return;
            }

            // Example: index 7 gives [Area.007], index 42 gives [Area.042].
            writer.WriteLine("[Area." + make3Digits(index) + "]");
            writer.WriteLine("Title=" + Title);
            if (Texture_ID != null && Texture_ID.Length > 0) {
                writer.WriteLine("Texture_ID=" + Texture_ID);
            }

            // handle special cases happening because of excision
            String rem = Local;
            // Relative Local paths of add-on XML components are resolved against the package
            // folder; packageRef must be set here.
            if (this.parent == PARENT.ADDONXML && !Path.IsPathRooted(rem)) {
                rem = System.IO.Path.Combine(packageRef.Path, rem);
            }
            // If Local ends in "\scenery" and that folder holds .bgl files, that ending is removed
            // so the entry points to the parent area. Example:
            // "C:\X\Scenery" becomes "C:\X". A null Local throws here.
            String sceneryFolder = System.IO.Path.DirectorySeparatorChar.ToString() + "scenery";
            if (rem.ToLower().EndsWith(sceneryFolder)) {
                DirectoryInfo dir = new DirectoryInfo(rem);
                if (dir.GetFiles("*.bgl").Length != 0) {
                    rem = rem.Substring(0, rem.Length - sceneryFolder.Length);
                }
            }

            writer.WriteLine("Local=" + rem);

            // The layer written is the export position, not the parsed Layer.
            writer.WriteLine("Layer=" + index);
            if (this.parent == PARENT.SCENERYCFG || this.packageRef == null) {
                writer.WriteLine("Active=" + (Active ? "TRUE" : "FALSE"));
            }
            // Add-on XML entries are only active when the owning package is active too.
            if (this.parent == PARENT.ADDONXML && packageRef != null) {
                writer.WriteLine("Active=" + ((Active && packageRef.Active) ? "TRUE" : "FALSE"));
            }
            writer.WriteLine("Required=" + (Required ? "TRUE" : "FALSE"));

            writer.WriteLine();

        }

        // converts an int to a string prepending 0 so one has 3 digits for better sortability
        public String make3Digits(int val) {
            String sVal = "" + val;
            // Numbers of 1000 or more are left with their full width, and negative values get no
            // padding.
            if (val < 10) {
                sVal = "00" + sVal;
            }
            else if (val < 100) {
                sVal = "0" + sVal;
            }

            return sVal;
        }

        // make a new component out of this scenery element
        public AddonComponent ToComponent() {
            AddonComponent retVal = new AddonComponent();
            retVal.Category = "Scenery";
            retVal.Name = Title;
            retVal.Path = Local;
            // Layer -1 (none read) is carried over as the text "-1".
            retVal.Layer = "" + Layer;
            return retVal;
        }

        public override string ToString() {
            return Title;
        }

        public String Key {
            get {
                // Identity key; missing parts become "Empty", so two entries lacking the same
                // fields share one key.
                return (Title != null ? Title : "Empty") + "|" + (Local != null ? Local : "Empty");
            }
        }

        /**
         *  Make the ordering of SceneryElements equal the ordering in "SimConnect - Scenery.xml" and "add-on.xml".
         */
        int IComparable<SceneryElement>.CompareTo(SceneryElement other) {
            // Lower layer first; with equal layers, add-on XML entries are ordered by package
            // index and then by component index, and other mixes by parent in reverse enum order.
            if (Layer == other.Layer) {
                if (this.parent == other.parent && this.parent == PARENT.ADDONXML) {
                    // Both entries must have packageRef and componentRef here, or this throws.
                    if (this.packageRef.Equals(other.packageRef)) {
                        return componentRef.index.CompareTo(other.componentRef.index);
                    }
                    else {
                        return packageRef.index.CompareTo(other.packageRef.index);
                    }

                }
                return -1 * parent.CompareTo(other.parent); // reverse order
            }
            else {
                return Layer.CompareTo(other.Layer); // lower value --> first in order
            }
        }


    }
}
