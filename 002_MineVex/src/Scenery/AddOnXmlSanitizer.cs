/*
 * Rewrites a text file line by line so that, in each line, the first opening and first closing
 * occurrence of each listed tag carries the letter case given in taglist. The file is rewritten
 * only when a tag actually changed.
 */
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace MineVex.Scenery
{
    public class AddOnXmlSanitizer
    {
        /// <summary>
        /// Tags match only as exactly "&lt;tag&gt;" or "&lt;/tag&gt;", ignoring case; a tag with
        /// attributes or inner spaces is left alone.
        /// </summary>
        private string[] taglist = new[]
        {
            "AddOn.Name",
            "AddOn.Description",
            "AddOn.Component",
            "Category",
            "Path",
            "Name",
            "Type",
            "Layer",
            "CommandLine",
            "DLLType",
            "DLLStartName",
            "DLLStopName",
            "NewConsole",
        };

        public void SanitizeFile(string filename, Encoding encoding)
        {
            List<string> lines = new List<string>();
			bool filechanged = false;
            // A byte order mark, if present, overrides the given encoding for reading, but writing
            // always uses the encoding passed in.
            using (StreamReader sr = new StreamReader(filename, encoding, true))
            {
                string line;
                while ((line = sr.ReadLine()) != null)
                {
                    foreach (string s in taglist)
                    {
                        // Example: for "<path>x</path>" and s "Path", i is 0 and "path" becomes
                        // "Path"; the closing match at 7 is then fixed from i+2.
                        int i = line.ToLower().IndexOf("<" + s.ToLower() + ">");
                        if (i >= 0 && !line.Substring(i+1, s.Length).Equals(s))
                        {
                            filechanged = true;
                            line = line.Substring(0, i + 1) + s + line.Substring(i + s.Length + 1);
                        }
                        i = line.ToLower().IndexOf("</" + s.ToLower() + ">");
                        if (i >= 0 && !line.Substring(i + 2, s.Length).Equals(s))
                        {
                            filechanged = true;
                            line = line.Substring(0, i + 2) + s + line.Substring(i + s.Length + 2);
                        }
                    }
                    lines.Add(line);
                }
            }   
            if (filechanged)
            {
                // All lines are held in memory first, so the same file can be overwritten here.
                using (StreamWriter sw = new StreamWriter(filename, false, encoding))
                {
                    foreach (string s in lines)
                    {
                        sw.WriteLine(s);
                    }
                }
            }
        }
    }
}
