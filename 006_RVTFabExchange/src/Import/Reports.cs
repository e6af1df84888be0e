/*
 * Keeps an import log in a text file beside the imported file, under the same name with a .log
 * extension. The constructor creates or overwrites that file and writes a timestamped header. Each
 * public method then reopens the file for appending, writes one entry, and closes it. Overloads
 * that take a validity flag write only when the flag is false. Overloads that take an ImpItem
 * prefix the message with that item's description.
 */
using System;
using System.IO;

namespace RVTFabExchange.Import
{
    public class Reports
    {
        private string FileName { get; set; }

        public Reports(string fileName)
        {
            // Only the extension changes, so "pipe.maj" maps to "pipe.log"; File.CreateText then
            // truncates any older log of that name, so each new Reports starts an empty log.
            FileName = Path.ChangeExtension(fileName, "log");
            using (StreamWriter w = File.CreateText(FileName))
            {
                LogEntry("Imported File: " + fileName, w);
            }
        }

        /// <summary>
        /// Writes a header with the current local time and long date, then the message on its own
        /// line.
        /// </summary>
        private void LogEntry(string logMessage, TextWriter sw)
        {
            sw.Write("\r\nLog Entry : ");
            sw.WriteLine("{0} {1}", DateTime.Now.ToLongTimeString(), DateTime.Now.ToLongDateString());
            Log(logMessage, sw);
        }

        /// <summary>
        /// The dashed separator marks the start of a new item block in the log.
        /// </summary>
        private void LogNewItem(string logMessage, TextWriter sw)
        {
            sw.WriteLine("-------------------------------");
            sw.WriteLine("{0}", logMessage);
            sw.Flush();
        }
        private void Log(string logMessage, TextWriter sw)
        {
            sw.WriteLine("{0}", logMessage);
            sw.Flush();
        }

        private void LogError(string logMessage, TextWriter sw)
        {
            sw.WriteLine("Error: {0}", logMessage);
            sw.Flush();
        }

        private void LogWarning(string logMessage, TextWriter sw)
        {
            sw.WriteLine("Warning: {0}", logMessage);
            sw.Flush();
        }


        /// <summary>
        /// Reads the log back and echoes it to the console line by line.
        /// </summary>
        void DumpLog()
        {
            // Open the log file
            using (StreamReader sr = File.OpenText(FileName))
            {
                string s = "";
                while ((s = sr.ReadLine()) != null)
                {
                    Console.WriteLine(s);
                }
                sr.Close();
            }
        }

        public void AddNewItem(string message)
        {
            // Opening and closing per call means each entry is written to disk before the method
            // returns.
            using (StreamWriter w = File.AppendText(FileName))
            {
                LogNewItem(message, w);
                w.Close();
            }
        }

        public void AddError(bool isValid, string message)
        {
            // Callers pass a check result directly: true writes nothing, false appends the error
            // line.
            if (!isValid)
            {
                using (StreamWriter w = File.AppendText(FileName))
                {
                    LogError(message, w);
                    w.Close();
                }
            }
        }

        public void AddWarning(bool isValid, string message)
        {
            if (!isValid)
            {
                using (StreamWriter w = File.AppendText(FileName))
                {
                    LogWarning(message, w);
                    w.Close();
                }
            }
        }

        /// <summary>
        /// Produces "&lt;family description&gt;: &lt;message&gt;" before the same flag test.
        /// </summary>
        public void AddError(bool isValid, ImpItem impItem, string message)
        {
            AddError(isValid, String.Format("{0}: {1}", impItem.FamilyDescription(), message));
        }


        public void AddWarning(bool isValid, ImpItem impItem, string message)
        {
            AddWarning(isValid, String.Format("{0}: {1}", impItem.FamilyDescription(), message));
        }

        public void Add(string message)
        {
            using (StreamWriter w = File.AppendText(FileName))
            {
                Log(message, w);
                w.Close();
            }
        }

        public void Add(bool isValid, string message)
        {
            if (!isValid)
            {
                Add(message);
            }
        }

        public void Add(ImpItem impItem)
        {
            // A "* " prefix marks the item's own description line.
            Add(String.Format("* {0}", impItem.Description()));
        }

        public void Add(ImpItem impItem, string message)
        {
            Add(String.Format("{0}: {1}", impItem.FamilyDescription(), message));
        }

        public void Add(bool isValid, ImpItem impItem, string message)
        {
            if (!isValid)
            {
                Add(impItem, message);
            }
        }
    }

}
