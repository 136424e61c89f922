using System;
using System.Collections.Specialized;
using System.IO;
using System.Collections;
using System.Globalization;
using System.Resources;
using System.Xml.Serialization;
using System.Xml;

namespace Localization
{
    /// <summary>
    /// The Resource Manager used to load Xml or text resources
    /// from a folder per culture.
    /// </summary>
    public class RPResourceManager: ResourceManager
    {
        protected const string TXT_EXT = ".txt";
        protected const string XML_EXT = ".xml";

        private string basePath = String.Empty;
        private string resName = "Strings";
        internal StringCollection missingCultures = new StringCollection();

        /// <summary>
        /// The invariant culture is loaded straight away, so the root folder's resources are
        /// present before any other culture is asked for.
        /// </summary>
        public RPResourceManager(string resourceName, string path) 
        {
            this.BaseNameField = resourceName;
            this.ResourceSets = new Hashtable();
            if (path != null) 
            {
                if (path.Length > 0)
                {
                    // A trailing backslash is added so that culture folder names and file names
                    // can be appended directly. A null or empty path is left as it is, which makes
                    // lookups relative.
                    if (!path.EndsWith("\\"))
                    {
                        path += "\\";
                    }
                }
            }
            this.basePath = path;

            // A ".xml" suffix in the resource name is removed, whatever its case, because both
            // extensions are appended to the name later.
            string rn = resourceName.ToLower();
            if (rn.EndsWith(XML_EXT))
            {
                this.resName = resourceName.Substring(0, resourceName.Length-XML_EXT.Length);
            }
            else
            {
                this.resName = resourceName;
            }
            LoadResourceSet(CultureInfo.InvariantCulture);
        }

        private void LoadXmlResource(string fileName, CultureInfo culture)
        {
            try
            {
                // deserialize this file, and then create a ResourceSet
                XmlSerializer s = new XmlSerializer(typeof(ContactXML));
                using (TextReader reader = File.OpenText(fileName))
                {
                    ContactXML data = (ContactXML) s.Deserialize(reader); 
                    ResourceSet set = new ResourceSet(new ContactXmlReader(data));
                    // Add throws if the culture is already present. That throw is swallowed here,
                    // along with any other load error, so the culture simply ends up with no set.
                    this.ResourceSets.Add(culture, set);
                }
            }
            catch
            {
            }
        }

        private void LoadText(string fileName, CultureInfo culture)
        {
            Console.WriteLine("Load Resources for Culture "+ culture.Name);
            TextResourceReader treader;
            TextReader txt = File.OpenText(fileName);
            treader = new TextResourceReader (txt);
            ResourceSet set = new ResourceSet(treader );
            // When the text reader is enumerated, it yields only string values, so the converted
            // file keeps text and drops any font.
            this.ResourceSets[culture] = set;
            txt.Close();

            // Persist as XML file
            string fullpath = fileName.Substring(0, fileName.LastIndexOf('.')) + XML_EXT;
            ContactXmlWriter writer = new ContactXmlWriter(fullpath);
            System.Collections.ICollection c = treader.tokens.Keys;
            foreach (object o in c) 
            {
                object val = treader.tokens[o];
                writer.AddResource(o.ToString(), val.ToString());
            }
            writer.Generate();
            writer.Close();
            writer.Dispose();
        }

        /// <summary>
        /// XML takes priority over text. A culture found in neither format is recorded as missing,
        /// so that InternalGetResourceSet does not try it again.
        /// </summary>
        public void LoadResourceSet(CultureInfo culture)
        {
            if (!HasResourceSet(culture))
            {
                string path = this.basePath;

                if (!culture.Equals(CultureInfo.InvariantCulture)) 
                {
                    path += culture.Name;
                    path += "\\";
                }
                string source = path + resName + XML_EXT;
                if (File.Exists(source))
                {
                    this.LoadXmlResource(source, culture);
                }
                else 
                {
                    source = path + resName + TXT_EXT;
                    if (File.Exists(source))
                    {
                        this.LoadText(source, culture);
                    }
                    else
                    {
                        Console.WriteLine("No resources for Culture " + culture.Name);
                        this.missingCultures.Add(culture.Name);
                        InternalGetResourceSet(culture, true, false);
                        return;
                    }
                }

                // Parents are loaded recursively until the invariant culture is reached. The
                // invariant culture is its own parent, so the recursion stops there, whether its
                // file loaded or not.
                if (culture.Parent != null && !culture.Equals(CultureInfo.InvariantCulture)) 
                {
                    CultureInfo parent = culture.Parent;

                    if (!HasResourceSet(parent))
                    {
                        LoadResourceSet(parent);
                    }
                }

            }
        }

        /// <summary>
        /// Lets the base class's lookups find the sets loaded here, which it no longer reads from
        /// ResourceSets: with tryParents the culture and then its parents are tried in turn, each
        /// loaded first when it has not been tried yet. As in the base class, a search through the
        /// parents that finds no set at all throws MissingManifestResourceException.
        /// </summary>
        protected override ResourceSet InternalGetResourceSet(CultureInfo culture, bool createIfNotExists, bool tryParents)
        {
            for (CultureInfo c = culture; ; c = c.Parent)
            {
                if (createIfNotExists && !HasResourceSet(c) && !missingCultures.Contains(c.Name))
                {
                    LoadResourceSet(c);
                }
                if (HasResourceSet(c))
                {
                    return (ResourceSet)this.ResourceSets[c];
                }
                if (!tryParents)
                {
                    return null;
                }
                if (c.Equals(CultureInfo.InvariantCulture))
                {
                    throw new MissingManifestResourceException("No " + resName + " resources in " + basePath);
                }
            }
        }

        public bool HasResourceSet(CultureInfo culture)
        {
            return this.ResourceSets.ContainsKey(culture);
        }
    }
}
