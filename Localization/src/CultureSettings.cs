/*
 * Holds a locale, a source path, a directory name and a list of selected file names, and reads and
 * writes them as XML with XmlSerializer. Load returns a default instance when the file is absent
 * or its content does not deserialize as settings.
 */
using System;
using System.IO;
using System.Collections.Specialized;
using System.Xml.Serialization;
using System.Xml;

namespace Localization
{
    /// <summary>
    /// Culture Settings for Resource Managemnet.  The UI project
    /// remembers which locale, and what WinForm and Xml were translated.
    /// </summary>
    [Serializable]
    public class CultureSettings
    {
        /// <summary>
        /// XmlSerializer writes these public fields as elements; the empty strings and empty
        /// collection are what a caller gets when no file is read.
        /// </summary>
        public string Locale = String.Empty;
        public string SourcePath = String.Empty;
        public string DirectoryName = String.Empty;
        public StringCollection SelectedFiles = new StringCollection();
        public CultureSettings () 
        {
        }

        public static CultureSettings Load(string path)
        {
            CultureSettings csettings = new CultureSettings();
            if (System.IO.File.Exists(path))
            {
                XmlSerializer s = new XmlSerializer(typeof(CultureSettings));
                TextReader r = File.OpenText(path);
                XmlTextReader reader = new XmlTextReader(r);
                // With no resolver, the reader does not fetch external resources the XML refers
                // to.
                reader.XmlResolver = null;
                try
                {
                    // CanDeserialize checks that the root element matches the serialized type;
                    // otherwise csettings stays the default instance.
                    if (s.CanDeserialize(reader))
                    {
                        csettings = s.Deserialize(reader) as CultureSettings;
                    }
                }
                catch (InvalidOperationException)
                {
                    // Content that does not read as settings gives the defaults too.
                }
                finally
                {
                    // Both readers are closed whether deserialization succeeded, was skipped or
                    // threw.
                    reader.Close();
                    r.Close();
                }
            }
            return csettings;
        }

        public void Save(string path)
        {
            XmlSerializer s = new XmlSerializer(typeof(CultureSettings));
            // CreateText replaces any existing file at path.
            TextWriter writer = File.CreateText(path);
            s.Serialize(writer, this);
            writer.Close();
        }
    }
}
