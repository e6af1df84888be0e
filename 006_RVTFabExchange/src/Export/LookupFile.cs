using System;
using System.IO;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Diagnostics;

namespace RVTFabExchange.Export
{

    class LookupFile
    {
        private String fileName;
        private StreamReader streamReader;
        //dictionary to store all lookup values from file
        private Dictionary<String, String> lookupTable;

        // constructor which takes the filename of the lookup table as a parameter
        public LookupFile(String FileName)
        {
            // FileName is resolved against the folder of the host process's main executable, not
            // the current directory.
            fileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, AppDomain.CurrentDomain.FriendlyName);
            fileName = Path.GetDirectoryName(fileName);
            fileName = Path.Combine(fileName, FileName);
        }

        // function that takes a string to lookup as a parameter and returns a string from the lookup table
        public String Lookup(String name)
        {
            name = name.Trim();
            // Read must run first; until then lookupTable is null. The first key whose pattern
            // matches the trimmed input wins.
            foreach (KeyValuePair<String, String> kp in lookupTable)
            {
                String key = kp.Key;
                try
                {
                    // A key that fails to parse as a pattern is skipped and the search goes on.
                    if (Regex.Match(name, key).Success)
                        return kp.Value;
                }
                catch (ArgumentException /*ex*/ )
                {
                }
            }
            // Null means no key matched.
            return null;
        }

        // function that read the lookup text file into a dictionary
        public bool Read()
        {
            using (streamReader = new StreamReader(fileName))
            {
                // Create a new Dictionary for storing lookup values
                lookupTable = new Dictionary<String, String>();

                // read through all lines in file and put values into dictionary
                String line;
                while ((line = streamReader.ReadLine()) != null)
                {
                    //Find line with ':'
                    int nIndex = line.IndexOf(":");

                    // Lines without a colon are ignored. The split is at the first colon, so
                    // values may contain colons.
                    if (nIndex != -1)
                    {
                        //Object containing Key and Value
                        string strKey = line.Substring(0, nIndex);
                        string strValue = line.Substring(nIndex + 1);

                        // Escape all special regex characters that might be in the key,
                        // then convert wildcard characters *.
                        strKey = "^" + Regex.Escape(strKey.Trim()).Replace("\\*", ".*").Replace("\\?", ".") + "$";
                        // Wildcards become anchored patterns, e.g. "Rect*" gives "^Rect.*$", which
                        // matches "Rectangular". A duplicate key keeps its first value.
                        if (lookupTable.ContainsKey(strKey) == false)
                        {
                            lookupTable.Add(strKey, strValue.Trim());
                        }
                    }
                }
            }

            // A missing file throws from the StreamReader constructor, so this method never
            // returns false.
            return true;
        }
    }
}
