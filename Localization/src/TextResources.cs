/*
 * Turns resource data into name/value tables that ResourceSet can enumerate, and writes name/value
 * pairs back out as a ContactXML document. TextResourceReader parses "name = value" lines.
 * ContactXmlReader flattens the extension items of a deserialized ContactXML and adds Font objects
 * for items with a font attribute. ContactXmlWriter collects strings as extension items under one
 * contact item and serializes them on Generate. Both readers build their whole table in the
 * constructor, so enumeration only walks a finished Hashtable, while the writer needs its
 * AddResource calls before Generate.
 */
using System;
using System.IO;
using System.Drawing;
using System.Collections;
using System.Xml.Serialization;
using System.Resources;


 namespace Localization
{
    /// <summary>
    /// Reads the old text resource files.  
    /// </summary>
    internal class TextResourceReader : IResourceReader
    {
        /// <summary>
        /// Keyed by trimmed name; RPResourceManager reads this table directly to copy the pairs
        /// into an XML file.
        /// </summary>
        internal Hashtable tokens;

        internal TextResourceReader(TextReader reader)
        {
            tokens = new Hashtable();
            // Lines are read until ReadLine returns null; the caller keeps the TextReader and
            // closes it.
            for (string line = reader.ReadLine(); line != null; line = reader.ReadLine())
            {
                // Only the first '=' splits the line, so values may contain '='. A line with no
                // '=' or one starting with '=' (stop of -1 or 0) is skipped.
                int stop = line.IndexOf('=');
                if (stop > 0)
                {
                    string name = line.Substring(0, stop).Trim();
                    // "Title = Hello" gives name "Title" and value "Hello" with one leading space
                    // removed; a value of just " " keeps its space because the check needs more
                    // than one character. Trailing spaces stay.
                    string value = line.Substring(stop + 1);
                    if (value.Length > 1 && value[0] == ' ')
                    {
                        value = value.Substring(1);
                    }
                    // A repeated name overwrites the earlier value.
                    tokens[name] = value;
                }
            }
        }

        #region IResourceReader Members

        public void Close()
        {
            // nothing to dispose
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        void System.IDisposable.Dispose()
        {
            // nothing to dispose
        }
        #endregion

        /// <summary>
        /// Gets the Resource Reader enumerator.
        /// </summary>
        /// <returns>IDictionaryEnumerator</returns>
        public System.Collections.IDictionaryEnumerator GetEnumerator()
        {
            // Yields DictionaryEntry items from the table, which ResourceSet reads as name/value
            // pairs.
            return this.tokens.GetEnumerator();
        }
    }
    
    /// <summary>
    ///  The Xml Resource reader. Builds a ResourceSet from a ContactXML details file.
    /// </summary>
    public class ContactXmlReader : IResourceReader
    {
        private Hashtable tokens;

        public ContactXmlReader(ContactXML data)
        {
            tokens = new Hashtable();

            // Null lists at either level are skipped rather than failing.
            if (data.ContactItems != null) 
            {
                foreach (ContactXMLItem item in data.ContactItems) 
                {
                    if (item.Extensions != null) 
                    {
                        foreach (ExtensionItem ext in item.Extensions) 
                        {
                            // Items lacking a name or text add nothing, not even a font.
                            if ((ext.name != null) && (ext.Text != null)) 
                            {
                                tokens[ext.name] = ext.Text;

                                if ((ext.font != null) && (ext.font.Length > 0)) 
                                {
                                     // Set the font for a resource that has a font attr
                                    string fontName;
                                    // The font key replaces the last dotted part of the name, so
                                    // "Form1.label1.Text" gives "Form1.label1.Font".
                                    string key = ext.name.Substring(0, ext.name.LastIndexOf('.'));
                                    key += ".Font";
                                    FontStyle fs = FontStyle.Regular;
                                    // The font attribute is a family name optionally followed by
                                    // comma-separated FontStyle names, OR-ed together: "Arial,
                                    // Bold, Italic" with fontsize "9" yields a 9-point bold italic
                                    // Arial.
                                    if (ext.font.IndexOf(',') > 0) 
                                    {
                                        string[] fontParts = ext.font.Split(',');
                                        fontName = fontParts[0].Trim();        // font
                                        for (int i=1; i<fontParts.Length; ++i) 
                                        {
                                            fs |= (FontStyle)Enum.Parse(typeof(FontStyle), fontParts[i].Trim());
                                        }    
                                    }
                                    else 
                                    {  
                                        fontName = (ext.font.Trim());
                                    }
                                    Font f = new Font(fontName, (float.Parse(ext.fontsize)), fs);
                                    // The stored value is a Font object, not a string, so it must
                                    // be fetched as an object rather than with GetString.
                                    tokens[key] = f;
                                }
                            }
                        }
                    }
                }
            }
        }

        #region IResourceReader Members

        public void Close()
        {
            // nothing to dispose
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        void System.IDisposable.Dispose()
        {
            // nothing to dispose
        }

        #endregion

        /// <summary>
        /// Gets the Resource Reader enumerator.
        /// </summary>
        /// <returns>IDictionaryEnumerator</returns>
        public System.Collections.IDictionaryEnumerator GetEnumerator()
        {
            return this.tokens.GetEnumerator();
        }

        /// <summary>
        /// Gets the name and value pairs read.
        /// </summary>
        /// <returns>Hashtable</returns>
        public System.Collections.Hashtable GetPairs()
        {
            // Returns the live table, not a copy, so changes made by the caller show up in later
            // enumeration.
            return this.tokens;
        }
    }


    /// <summary>
    /// The Xml Resource Writer for Contact
    /// </summary>
    public class ContactXmlWriter : IResourceWriter
    {
        protected ContactXML m_data;
        protected ContactXMLItem rootItem;
        protected string path = String.Empty;

        public ContactXmlWriter(string fileName)
        {
            // The path is used only by the parameterless Generate.
            path = fileName;
            this.m_data = new ContactXML();
            this.rootItem = new ContactXMLItem(); 
            // Every string added later goes into this one item's Extensions list, so the output
            // holds a single contact item.
            m_data.ContactItems.Add(rootItem);
        }
        #region IResourceWriter Members

        /// <summary>
        /// The byte[] and object overloads discard their data; only strings reach the file.
        /// </summary>
        public void AddResource(string name, byte[] data)
        {
            // not supported
        }

        public void AddResource(string name, object data)
        {
            // not supported
        }

        public void AddResource(string name, string value)
        {
            ExtensionItem eItem = new ExtensionItem();
            eItem.name = name;
            // Items are marked Extended with name and text, which is what ContactXmlReader reads
            // back.
            eItem.extensionType = ExtensionItemExtensionType.Extended;
            eItem.Text = value;

            this.rootItem.Extensions.Add(eItem);
        }

        public void AddResource(string name, string value, Font font, string desc)
        {
            ExtensionItem eItem = new ExtensionItem();
            eItem.name = name;
            eItem.extensionType = ExtensionItemExtensionType.Extended;
            eItem.Text = value;
            if (font != null) 
            {
                // The font is stored as family plus Style.ToString(); a combined style such as
                // "Bold, Italic" splits back into both flags in ContactXmlReader.
                eItem.font = font.Name;
                if (font.Style != FontStyle.Regular) 
                {
                    eItem.font += "," +font.Style.ToString();
                }
                eItem.fontsize = font.Size.ToString();
            }

            if ((desc != null) && (desc.Length > 0)) 
            {
                eItem.Contents = desc;
            }
            this.rootItem.Extensions.Add(eItem);
        }

        public void Generate()
        {
            // With no path set, nothing is written.
            if (!String.IsNullOrEmpty(this.path)) 
            {
                Generate(this.path);
            }
        }

        public void Generate(string fullpath)
        {
            // Any exception from creating or serializing the file is caught here, so the caller
            // gets no sign of failure.
            try 
            {
                XmlSerializer s = new XmlSerializer(typeof(ContactXML));
                TextWriter writer = File.CreateText(fullpath);
                s.Serialize(writer, this.m_data);
                writer.Flush();
                writer.Close();
            }
            catch 
            {
                
            }
        }
        public void Close()
        {
            
        }

        /// <summary>
        /// Dropping the data and root item means this belongs after Generate, as
        /// RPResourceManager's LoadText calls it.
        /// </summary>
        public void Dispose()
        {
            this.m_data = null;
            rootItem = null;
        }

        #endregion
    }
}
