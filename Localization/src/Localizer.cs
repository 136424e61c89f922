/*
 * Localizes a Windows Forms control tree at run time from one shared resource manager, and records
 * each string that has no translation so it can be written out as an XML file. A caller runs
 * Initialize once, or LocalizeForm does it with default settings, and then calls LocalizeForm for
 * each form. That creates a Localizer bound to a culture, which reflects over the form's declared
 * fields, suspends layout, rewrites text, fonts, list items, tree nodes and tooltips, and then
 * resumes layout. Text lookups go through GetSafeString, which prefixes keys with the form's own
 * resource base name, queries the shared manager and falls back to the control's current value.
 * Each fallback is recorded once in the static missing dictionary and in a lazily created XML
 * writer that SaveMissing flushes, while ExtractResources and ExtractLiterals walk types without
 * live instances to collect the same keys.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Resources;
using System.Reflection;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Globalization;
using System.ComponentModel;
using System.Drawing;

namespace Localization
{
    /// <summary>
    /// A wrapper for the ResourceManager class that sets the language of a 
    /// textual items on a Windows Form.
    /// </summary>
    /// 
    /// <remarks>
    /// <para>This class contains the methods used to set the language of an application
    /// written with Windows Forms.  The language is set through the use of a 
    /// ResourceManager.  Each Form will have a default namem, usual located in the
    /// Form's Text, Font, or Name property.  This default value is used to find the 
    /// corresponding entries in the desired language file.</para>
    /// 
    /// <para>When a Form is not found in the language file, all of the default settings
    /// are kept for that Form.  Also, if the text type is not found in the language
    /// file (for instance there is no entry for the Form's Size caption), then the
    /// default is used there also</para>
    /// </remarks>
    public class Localizer
    {
        #region Constants

        /// <summary>
        /// Resource name used when LocalizeForm runs before Initialize; the path is then null, so
        /// the missing-strings file becomes a plain relative Missing.xml.
        /// </summary>
        private const string DEFAULT_NAME = "Strings";

        #endregion

        #region Private Members

        /// <summary>
        /// Resource manager used for every instance.
        /// </summary>
        private static RPResourceManager rm = null;

        /// <summary>
        /// Maps each lookup key, as built by the caller, to the fallback text used for it. Every
        /// Add is guarded by ContainsKey, so a key is kept once, and the same pair is passed to the
        /// XML writer at the same time.
        /// </summary>
        private static Dictionary<string, string> missing = new Dictionary<string,string>();

        private const string MISSING_STRINGS = "Missing.txt";

        /// <summary>
        /// Culture for the translated lookups against the shared manager. The public constructor
        /// fixes it to the invariant culture; LocalizeForm passes the requested one through the
        /// private constructor.
        /// </summary>
        protected CultureInfo m_culture;

        /// <summary>
        /// Controls this instance has already processed, so that a user control reached twice
        /// through nested fields is localized once. LocalizeForm creates a new Localizer per call,
        /// so the list starts empty for each form.
        /// </summary>
        protected ArrayList m_curList;

        /// <summary>
        /// Folder given to Initialize. It must be set before XmlWriter is first read, because the
        /// writer is created once and keeps the file name it was given.
        /// </summary>
        private static string basePath = null;

        private static ContactXmlWriter xmlMissing = null;

        /// <summary>
        /// Creates the writer on first use and keeps it for the rest of the process. For example, a
        /// base path of Lang gives Lang\Missing.xml, and a null or empty path gives Missing.xml in
        /// the working directory.
        /// </summary>
        private static ContactXmlWriter XmlWriter
        {
            get
            {
                if (xmlMissing == null)
                {
                    xmlMissing = new ContactXmlWriter(String.IsNullOrEmpty(basePath) ? "Missing.xml" : basePath + "\\Missing.xml");
                }
                return xmlMissing;
            }
        }

        /// <summary>
        /// Becomes true as soon as any fallback has been recorded, whether by form localization or
        /// by extraction.
        /// </summary>
        public static bool MissingFound
        {
            get
            {
                return missing.Count > 0;
            }
        }

        /// <summary>
        /// Only touches the writer when something was recorded. Because recording also calls the
        /// writer, it already exists at that point, and Generate is called without a path, so the
        /// writer's own file name is used.
        /// </summary>
        public static void SaveMissing()
        {
            if (missing.Count > 0)
            {
                XmlWriter.Generate();
            }
        }

        /// <summary>
        /// Same as the parameterless overload, but the caller chooses the output path.
        /// </summary>
        public static void SaveMissing(string path)
        {
            if (missing.Count > 0)
            {
                XmlWriter.Generate(path);
            }
        }

        /// <summary>
        /// Binds lookups to the invariant culture, which suits the extraction methods that need no
        /// target language.
        /// </summary>
        public Localizer()
        {
            m_culture = CultureInfo.InvariantCulture;
            m_curList = new ArrayList();
        }

        /// <summary>
        /// Used by LocalizeForm to bind a fresh instance to the requested culture.
        /// </summary>
        private Localizer(CultureInfo culture)
        {
            m_culture = culture;
            m_curList = new ArrayList();
        }

        /// <summary>
        /// Null until Initialize has run, either directly or through LocalizeForm.
        /// </summary>
        public static ResourceManager CurrentResources
        {
            get
            {
                return rm;
            }
        }

        /// <summary>
        /// Switches read while localizing and extracting. Initialize resets every one of them to
        /// its default (text and tooltips on, the rest off), so callers must change them after
        /// Initialize, not before.
        /// </summary>
        private static bool applyText;
        private static bool applySize;
        private static bool applyLocation;
        private static bool applyRightToLeft;
        private static bool applyRightToLeftLayout;
        private static bool applyToolTip;
        private static bool applyHelp;

        /// <summary>
        /// When false, ChangeFormLanguage and ExtractResources skip text, header text, fonts, item
        /// lists and tree nodes, and they also skip recursion into nested user controls, since all
        /// of these sit in the same block.
        /// </summary>
        public static bool ApplyText
        {
            get
            {
                return applyText;
            }
            set
            {
                applyText = value;
            }
        }

        public static bool ApplySize
        {
            get
            {
                return applySize;
            }
            set
            {
                applySize = value;
            }
        }

        public static bool ApplyLocation
        {
            get
            {
                return applyLocation;
            }
            set
            {
                applyLocation = value;
            }
        }

        public static bool ApplyRightToLeft
        {
            get
            {
                return applyRightToLeft;
            }
            set
            {
                applyRightToLeft = value;
            }
        }

        public static bool ApplyRightToLeftLayout
        {
            get
            {
                return applyRightToLeftLayout;
            }
            set
            {
                applyRightToLeftLayout = value;
            }
        }

        /// <summary>
        /// Controls both passes: the ToolTipTitle and ToolTipText properties, and the per-control
        /// texts set through a ToolTip component.
        /// </summary>
        public static bool ApplyToolTip
        {
            get
            {
                return applyToolTip;
            }
            set
            {
                applyToolTip = value;
            }
        }

        public static bool ApplyHelp
        {
            get
            {
                return applyHelp;
            }
            set
            {
                applyHelp = value;
            }
        }

        /// <summary>
        /// Initialize sets both of these to true.
        /// </summary>
        private static bool preserveFormSize;
        private static bool preserveFormLocation;

        public static bool PreserveFormSize
        {
            get
            {
                return preserveFormSize;
            }
            set
            {
                preserveFormSize = value;
            }
        }

        public static bool PreserveFormLocation
        {
            get
            {
                return preserveFormLocation;
            }
            set
            {
                preserveFormLocation = value;
            }
        }

        /// <summary>
        /// Replaces the shared manager and resets every switch, so a second call discards the
        /// earlier manager and any flags the caller had changed.
        /// </summary>
        public static void Initialize(string name, string path)
        {
            basePath = path;
            rm = new RPResourceManager(name, path);
            applyText = true;
            applySize = false;
            applyLocation = false;
            applyRightToLeft = false;
            applyRightToLeftLayout = false;
            applyToolTip = true;
            applyHelp = false;
            preserveFormSize = true;
            preserveFormLocation = true;
            // The invariant set is loaded and then preloaded with creation and parent fallback
            // enabled; any error from the preload is swallowed, so Initialize still completes
            // without it.
            if (!rm.HasResourceSet(CultureInfo.InvariantCulture))
            {
                rm.LoadResourceSet(CultureInfo.InvariantCulture);
                try
                {
                    // Try to preload it.  If not, we will throw an exception
                    rm.GetResourceSet(CultureInfo.InvariantCulture, true, true);
                }
                catch
                {
                    // ignore
                }
            }
            // The current UI culture's set is loaded only if absent, and an exception here is
            // tolerated, so an application runs even when no file exists for its language.
            try
            {
                if (!rm.HasResourceSet(CultureInfo.CurrentUICulture))
                    rm.LoadResourceSet(CultureInfo.CurrentUICulture);
            }
            catch
            {
                // It's ok not to have the culture
            }
        }

        /// <summary>
        /// Uses rm directly, so Initialize or LocalizeForm must have run before this is called.
        /// </summary>
        public static bool HasResourceSet(CultureInfo culture)
        {
            return rm.HasResourceSet(culture);
        }

        /// <summary>
        /// Looks the key up in the manager's default culture. Any exception, including one caused
        /// by a null manager, leaves the result false, and a found but null object also counts as
        /// absent.
        /// </summary>
        public static bool HasResource(string key)
        {
            bool result = false;
            try
            {
                object obj = rm.GetObject(key);
                result = (obj != null);
            }
            catch
            {
            }
            return result;
        }

        /// <summary>
        /// Returns the manager's own collection object, not a copy.
        /// </summary>
        public static StringCollection MissingCultures()
        {
            return rm.missingCultures;
        }

        public static string GetString(string key)
        {
            return GetString(key, CultureInfo.CurrentUICulture);
        }

        /// <summary>
        /// A null or empty token returns null without any lookup, and lookup exceptions also give
        /// null, so callers handle null rather than an exception.
        /// </summary>
        public static string GetString(string token, CultureInfo ci)
        {
            string res = null;
            if (token != null && token.Length > 0)
            {
                try
                {
                    res = rm.GetString(token, ci);
                }
                catch
                {
                }
            }
            return res;
        }

        public static void LocalizeForm(Control form)
        {
            LocalizeForm(form, CultureInfo.CurrentUICulture);
        }

        /// <summary>
        /// Localize a Windows Form, using the specified culture.
        /// </summary>
        /// <param name="form">The form to localize.</param>
        /// <param name="culture">The culture to use in localization.</param>
        public static void LocalizeForm(Control form, CultureInfo culture)
        {
            // Lazy setup with the default resource name, which also resets all switches to their
            // defaults.
            if (rm == null)
            {
                Initialize(DEFAULT_NAME, null);
            }
            if (!rm.HasResourceSet(culture))
            {
                rm.LoadResourceSet(culture);
            }
            // A new instance per call, so the visited-control list and the culture belong to this
            // one form's walk.
            Localizer localizer = new Localizer(culture);
            localizer.ChangeFormLanguage(form);
        }

        /// <summary>
        /// Generate a list of all controls on the form, and save to a file.  The file name is given the name passed into the method.
        /// </summary>
        /// <param name="name"></param>
        public static void GenerateTest(string name)
        {
            // When the invariant set is present, every entry in it is written; otherwise the
            // recorded missing strings are written. Each value gets a running counter prefix, so
            // the third entry with the value OK is written as 2OK. This method needs rm to be
            // initialized.
            ContactXmlWriter writer = new ContactXmlWriter(name);
            int iterator = 0;
            if (rm.HasResourceSet(CultureInfo.InvariantCulture))
            {
                ResourceSet set = rm.GetResourceSet(CultureInfo.InvariantCulture, true, true);
                IDictionaryEnumerator enumerator = set.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    writer.AddResource(enumerator.Key.ToString(), iterator.ToString() + enumerator.Value.ToString());
                    iterator++;
                }
            }
            else
            {
                string key;
                string value;
                System.Collections.IEnumerator enumerator = missing.Keys.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    key = (string)enumerator.Current;
                    value = missing[key];
                    writer.AddResource(key, iterator.ToString() + value);
                    iterator++;
                }
            }
            // Generate writes the file, and Close releases the writer; this writer is separate
            // from the shared missing-strings writer.
            writer.Generate();
            writer.Close();
        }

        /// <summary>
        /// Recursively changes all resource values to the culture
        /// set when the method's parent object was initialized.
        /// </summary>
        /// <param name="form">The controls to change language</param>
        public void ChangeFormLanguage(Control form)
		{
            // Set when the form's assembly references any assembly whose name contains
            // Microsoft.VisualBasic. In that case a leading underscore is stripped from field
            // names below, so that the names match the keys in the resources.
            bool VBFormDetected = false;
            Type ftype = form.GetType();
            Assembly asm = ftype.Assembly;
            AssemblyName[] anames = asm.GetReferencedAssemblies();
            string fieldName;

            foreach (AssemblyName an in anames)
            {
                if (an.Name.Contains("Microsoft.VisualBasic"))
                {
                    VBFormDetected = true;
                }
            }

			// The ArrayList object will hold the names of
			// the controls so that objects which were already
			// searched will not be searched again.
			if(m_curList.Contains(form))
				return;
			else
				m_curList.Add(form);

            // The form's own manager is used for its BaseName, which prefixes every key in the
            // shared manager, and for invariant lookups. If the component manager cannot be built,
            // a plain ResourceManager for the same type is used instead.
            ResourceManager crm = null;
            try
            {
                crm = new ComponentResourceManager(form.GetType());
            }
            catch (Exception)
            {
                crm = new ResourceManager(form.GetType());
            }

// Diagnostic console output comparing the form's resource base name with the shared manager's base
// name.
Console.WriteLine("CRM.BaseName = " + crm.BaseName);
Console.WriteLine("Master.BaseName = " + Localizer.rm.BaseName);

            // Get the controls and properties of the form
            // DeclaredOnly means only fields of the concrete form type are visited. Controls
            // declared in a base form are reached only as their own user controls.
            FieldInfo[] field_list = form.GetType().GetFields(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.NonPublic);
            // The extra slot is for the $this entry that stands for the form itself.
            List<ChangeInfo> infoList = new List<ChangeInfo>(field_list.Length + 1);
            //-- add the name of the form itself here.  Fields (controls) do not have a reference to the form otherwise
            infoList.Add(new ChangeInfo("$this", form, form.GetType()));

			// get all the fields on the form that are not TextBox types
            for(int iField = 0; iField < field_list.Length; iField++)
			{
				// Fields whose declared type derives from TextBoxBase are skipped, so their Text
				// is never replaced. A field declared exactly as TextBoxBase is not a subclass of
				// it and is still processed.
				if((field_list[iField].FieldType.IsSubclassOf(typeof(TextBoxBase))) )
					continue;
				// We have to look to the Value, since if we have an inherited field,
				// it will not give us the correct information about the object without value.
                object obj = field_list[iField].GetValue(form);
                // A field whose value is null is logged and left out, so no entry below ever has a
                // null Value.
                if (obj == null)
                    Console.WriteLine("NULL Control for " + field_list[iField].Name);
                else
				{
                    fieldName = field_list[iField].Name;
                    // Strips the leading underscore from field names; for example, _btnOk becomes
                    // btnOk before it is used in keys.
                    if (VBFormDetected && fieldName[0] == '_')
                    {
                        fieldName = fieldName.Substring(1);
                    }
                    // Stores the field's declared type rather than the object's runtime type, so
                    // every property lookup below sees only what the declared type exposes.
                    infoList.Add(new ChangeInfo(fieldName, obj, field_list[iField].FieldType));
				}					
			}
            // Releases the spare capacity left behind by skipped and null fields.
            infoList.TrimExcess();

            // Layout is suspended on every Control entry, including the form itself, before any
            // property changes, so that many text and font changes do not each trigger a layout
            // pass.
            for (int iInfo = 0; iInfo < infoList.Count; iInfo++)
            {
                if (infoList[iInfo].Type.IsSubclassOf(typeof(Control)))
                {
                    infoList[iInfo].Type.InvokeMember("SuspendLayout", BindingFlags.InvokeMethod, null, infoList[iInfo].Value, null);
                }
            }

			// Get all the properties of the specified control
            if (applyText)
            {
                for (int iInfo = 0; iInfo < infoList.Count; iInfo++)
                {
                    Console.WriteLine("Localize Type " + infoList[iInfo].Type.Name + " for " + infoList[iInfo].Name);
                    // Requesting Text with a string return type means that a type whose Text has
                    // some other type is not touched.
                    PropertyInfo oProp = infoList[iInfo].Type.GetProperty("Text", typeof(string));
                    if (oProp != null && oProp.CanWrite)
                    {
                        string tempT = GetSafeString(infoList[iInfo], crm, "Text");
                        // A null or empty result leaves the control's current text as it is.
                        if (tempT != null && tempT.Length > 0)
                        {
                            oProp.SetValue(infoList[iInfo].Value, tempT, null);
                        }
                    }
                    oProp = infoList[iInfo].Type.GetProperty("HeaderText", typeof(string));
                    if (oProp != null && oProp.CanWrite)
                    {
                        string tempT = GetSafeString(infoList[iInfo], crm, "HeaderText");
                        if (tempT != null && tempT.Length > 0)
                        {
                            oProp.SetValue(infoList[iInfo].Value, tempT, null);
                        }
                    }
                    // Only types with a writable Font property go to SetProperty, which assigns
                    // the font only when a translated object exists.
                    oProp = infoList[iInfo].Type.GetProperty("Font", typeof(Font));
                    if (oProp != null && oProp.CanWrite)
                    {
                        SetProperty(infoList[iInfo], "Font", crm);
                    }
					// Do other collections here.
                    if (infoList[iInfo].Value is ToolStripComboBox)
                    {
                        ToolStripComboBox comboBox = (ToolStripComboBox)infoList[iInfo].Value;
                        ReloadComboBoxItems(comboBox, crm);
                    }
                    else if (infoList[iInfo].Value is ComboBox)
                    {
                        ComboBox comboBox = (ComboBox)infoList[iInfo].Value;
                        ReloadComboBoxItems(comboBox, crm);
                    }
                    else if (infoList[iInfo].Value is ListBox)
                    {
                        ListBox listBox = (ListBox)infoList[iInfo].Value;
                        ReloadListBoxItems(listBox, crm);
                    }
                    else if (infoList[iInfo].Value is DomainUpDown)
                    {
                        DomainUpDown domainUpDown = (DomainUpDown)infoList[iInfo].Value;
                        ReloadUpDownItems(domainUpDown, crm);
                    }
                    else if (infoList[iInfo].Value is TreeView)
                    {
                        TreeView treeView = (TreeView)infoList[iInfo].Value;
                        ReloadTreeViewNodes(treeView, crm);
                    }
                    // Recurses into nested user controls while this form's layout is still
                    // suspended. The $this entry is excluded, and m_curList stops a control from
                    // being walked again.
                    if (infoList[iInfo].Value is UserControl)
                    {
                        if (!infoList[iInfo].Name.Equals("$this"))
                        {
                            ChangeFormLanguage((Control)infoList[iInfo].Value);
                        }
                    }
                }
            }
            {
                if (applyToolTip)
                {
                    ToolTip toolTip = null;
                    // Starts at 1 to skip the $this entry for the form.
                    for (int i = 1; i < infoList.Count; i++)
                    {
                        // Matches only fields whose declared type is exactly ToolTip. When there
                        // are several, toolTip keeps the last one, and that one is used in the
                        // per-control pass below.
                        if (infoList[i].Type == typeof(ToolTip))
                        {
                            toolTip = (ToolTip)infoList[i].Value;
                            string tempT = GetSafeString(infoList[i], crm, "ToolTipTitle");
                            if (tempT != null && tempT.Length > 0)
                            {
                                toolTip.ToolTipTitle = tempT;
                            }
                        }
                        // This covers types that carry their own ToolTipText property rather than
                        // relying on a ToolTip component.
                        PropertyInfo oProp = infoList[i].Type.GetProperty("ToolTipText", typeof(string));
                        if (oProp != null && oProp.CanWrite)
                        {
                            string tempT = GetSafeString(infoList[i], crm, "ToolTipText");
                            if (tempT != null && tempT.Length > 0)
                            {
                                oProp.SetValue(infoList[i].Value, tempT, null);
                            }
                        }
                    }
                    // Each control's tooltip is keyed as the control name plus .ToolTip, for
                    // example btnOk.ToolTip, and GetSafeString prefixes it with the form's base
                    // name.
                    if (toolTip != null)
                    {
                        for (int i = 0; i < infoList.Count; i++)
                        {
                            if (infoList[i].Type.IsSubclassOf(typeof(Control)))
                            {
                                string currentT = toolTip.GetToolTip((Control)infoList[i].Value);
                                if (currentT != null)
                                {
                                    string tempT = GetSafeString(crm, infoList[i].Name + ".ToolTip", currentT);
                                    if (tempT != null && tempT.Length > 0)
                                    {
                                        toolTip.SetToolTip((Control)infoList[i].Value, tempT);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Resumes layout in reverse order, so that the fields are resumed first and the $this
            // form, which sits at index 0, is resumed last.
            for (int iInfo = infoList.Count - 1; iInfo >= 0; iInfo--)
            {
                if (infoList[iInfo].Type.IsSubclassOf(typeof(Control)))
                {
                    // Passing true performs any layout that was held back while layout was
                    // suspended.
                    infoList[iInfo].Type.InvokeMember("ResumeLayout", BindingFlags.InvokeMethod, null, infoList[iInfo].Value, new object[] { true });
                }
            }
		}

        /// <summary>
        /// Walks a form type without creating an instance, so each entry has a null Value. The
        /// GetSafeString calls are made only for their side effect: a key that exists in the type's
        /// own invariant resources but has no entry in the shared manager is recorded as missing.
        /// The method returns silently if no resource manager can be built for the type.
        /// </summary>
        public void ExtractResources(Type type)
        {
            ResourceManager crm = null;
            try
            {
                crm = new ComponentResourceManager(type);
            }
            catch (Exception)
            {
                try
                {
                    crm = new ResourceManager(type);
                }
                catch (Exception)
                {
                    return;
                }
            }

            // Get the controls and properties of the form
            bool VBFormDetected = false;
            Assembly asm = type.Assembly;
            AssemblyName[] anames = asm.GetReferencedAssemblies();
            string fieldName;

            foreach (AssemblyName an in anames)
            {
                if (an.Name.Contains("Microsoft.VisualBasic"))
                {
                    VBFormDetected = true;
                }
            }

            // Reads the same declared fields as ChangeFormLanguage, but uses only their names and
            // types.
            FieldInfo[] field_list = type.GetFields(BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.NonPublic);
            List<ChangeInfo> infoList = new List<ChangeInfo>(field_list.Length + 1);
            //-- add the name of the form itself here.  Fields (controls) do not have a reference to the form otherwise
            infoList.Add(new ChangeInfo("$this", null, type));

            // get all the fields on the form that are not TextBox types
            for (int iField = 0; iField < field_list.Length; iField++)
            {
                if ((field_list[iField].FieldType.IsSubclassOf(typeof(TextBoxBase))))
                    continue;

                fieldName = field_list[iField].Name;
                if (VBFormDetected && fieldName[0] == '_')
                {
                    fieldName = fieldName.Substring(1);
                }
                // Field values are never read here, so, unlike ChangeFormLanguage, fields that
                // would hold null are still listed.
                infoList.Add(new ChangeInfo(fieldName, null, field_list[iField].FieldType));
            }
            infoList.TrimExcess();

            // Get all the properties of the specified control
            if (applyText)
            {
                for (int iInfo = 0; iInfo < infoList.Count; iInfo++)
                {
                    PropertyInfo oProp = infoList[iInfo].Type.GetProperty("Text", typeof(string));
                    if (oProp != null && oProp.CanWrite)
                    {
                        // The result is discarded; the call is made only so that an untranslated
                        // key gets recorded.
                        GetSafeString(infoList[iInfo], crm, "Text");
                    }
                    oProp = infoList[iInfo].Type.GetProperty("HeaderText", typeof(string));
                    if (oProp != null && oProp.CanWrite)
                    {
                        GetSafeString(infoList[iInfo], crm, "HeaderText");
                    }
                    oProp = infoList[iInfo].Type.GetProperty("Font", typeof(Font));
                    if (oProp != null && oProp.CanWrite)
                    {
                        // With a null Value, SetProperty only reads the type's own resources and
                        // assigns nothing.
                        SetProperty(infoList[iInfo], "Font", crm);
                    }
                    // Do other collections here.
                    // Every value is null here, so the kind of control is told by its type.
                    if (typeof(ToolStripComboBox).IsAssignableFrom(infoList[iInfo].Type))
                    {
                        // Probes the numbered item keys for this control until the first one
                        // without a translation.
                        ExtractItems(crm, infoList[iInfo].Name);
                    }
                    else if (typeof(ComboBox).IsAssignableFrom(infoList[iInfo].Type))
                    {
                        ExtractItems(crm, infoList[iInfo].Name);
                    }
                    else if (typeof(ListBox).IsAssignableFrom(infoList[iInfo].Type))
                    {
                        ExtractItems(crm, infoList[iInfo].Name);
                    }
                    else if (typeof(DomainUpDown).IsAssignableFrom(infoList[iInfo].Type))
                    {
                        ExtractItems(crm, infoList[iInfo].Name);
                    }
                    else if (infoList[iInfo].Value is TreeView)
                    {
                        TreeView treeView = (TreeView)infoList[iInfo].Value;
                        ReloadTreeViewNodes(treeView, crm);
                    }
                    // Recurses on the field's type itself. Unlike ChangeFormLanguage, this walk
                    // has no visited list.
                    if (typeof(UserControl).IsAssignableFrom(infoList[iInfo].Type) && !infoList[iInfo].Name.Equals("$this"))
                    {
                        ExtractResources(infoList[iInfo].Type);
                    }
                }
            }
            {
                if (applyToolTip)
                {
                    for (int i = 1; i < infoList.Count; i++)
                    {
                        if (infoList[i].Type == typeof(ToolTip))
                        {
                            GetSafeString(infoList[i], crm, "ToolTipTitle");
                        }
                        PropertyInfo oProp = infoList[i].Type.GetProperty("ToolTipText", typeof(string));
                        if (oProp != null && oProp.CanWrite)
                        {
                            GetSafeString(infoList[i], crm, "ToolTipText");
                        }
                    }
                    for (int i = 0; i < infoList.Count; i++)
                    {
                        if (infoList[i].Type.IsSubclassOf(typeof(Control)))
                        {
                            // Checks the key formed from the control name plus .ToolTip, the same
                            // key the live tooltip pass uses.
                            GetSafeString(infoList[i], crm, "ToolTip");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Collects the static string fields declared by the class, checks each name against the
        /// shared manager, and writes a C# source file for the class. Activator.CreateInstance
        /// needs a public parameterless constructor, even though only static fields are read.
        /// </summary>
        public void ExtractLiterals(Type t)
        {
            FieldInfo[] field_list = t.GetFields(BindingFlags.DeclaredOnly | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic);
            object o = Activator.CreateInstance(t);
            object resultValue;
            string fileName = t.FullName + ".cs";
            bool defaultdefined = false;
            NameValueCollection strings = new NameValueCollection();
            for (int iField = 0; iField < field_list.Length; iField++)
            {
                if (field_list[iField].FieldType == typeof(string))
                {
                    resultValue = field_list[iField].GetValue(o);
                    if (resultValue != null)
                    {
                        strings.Add(field_list[iField].Name, resultValue.ToString());
                    }
                }
                else if (field_list[iField].FieldType == typeof(NameValueCollection))
                {
                    // A NameValueCollection field replaces every string gathered so far, stops the
                    // scan, and also suppresses writing the source file.
                    defaultdefined = true;
                    strings = (NameValueCollection)field_list[iField].GetValue(o);
                    break;
                }
            }
            string result;
            string resultKey;
            foreach (string key in strings.Keys)
            {
                resultKey = key;
                try
                {
                    // Only an exception from this lookup records the key, and it is recorded
                    // without a base name prefix; a lookup that simply returns null records
                    // nothing.
                    result = rm.GetString(resultKey);
                }
                catch (Exception)
                {
                    if (!missing.ContainsKey(key))
                    {
                        result = strings[key];
                        XmlWriter.AddResource(key, result, (Font)null, result);
                        missing.Add(key, result);
                    }
                }
            }

            // Generate a file that defines the constants and a read accessor function
            if (!defaultdefined)
            {
                // The file, named after the full type name (for example Demo.Texts.cs), is deleted
                // and rebuilt on every run in the working directory.
                if (File.Exists(fileName))
                {
                    File.Delete(fileName);
                }
                File.AppendAllText(fileName, "using System;\r\nusing System.Collections.Specialized;\r\n\r\n");
                File.AppendAllText(fileName, "namespace " + t.Namespace);
                File.AppendAllText(fileName, "{\r\n");
                File.AppendAllText(fileName, "    public class " + t.Name);
                File.AppendAllText(fileName, "\r\n    {\r\n");

                // The generated GetString returns the shared resource when one exists, and
                // otherwise returns the default table entry. When the table has no entry for the
                // key either, it calls the localizer anyway, which may give null.
                File.AppendAllText(fileName, "\r\n        public static string GetString(string key)\r\n");
                File.AppendAllText(fileName, "        {\r\n");
                File.AppendAllText(fileName, "            string result = key;\r\n");
                File.AppendAllText(fileName, "            if(Localization.Localizer.HasResource(key))\r\n");
                File.AppendAllText(fileName, "            {\r\n");
                File.AppendAllText(fileName, "                result = Localization.Localizer.GetString(key);\r\n");
                File.AppendAllText(fileName, "            }\r\n");
                File.AppendAllText(fileName, "            else if(defaultStrings[key] == null)\r\n");
                File.AppendAllText(fileName, "            {\r\n");
                File.AppendAllText(fileName, "                result = Localization.Localizer.GetString(key);\r\n");
                File.AppendAllText(fileName, "            }\r\n");
                File.AppendAllText(fileName, "            else\r\n");
                File.AppendAllText(fileName, "            {\r\n");
                File.AppendAllText(fileName, "                result = defaultStrings[key];\r\n");
                File.AppendAllText(fileName, "            }\r\n");
                File.AppendAllText(fileName, "            return result;\r\n");
                File.AppendAllText(fileName, "        }\r\n\r\n");

                for (int iKey = 0; iKey < strings.AllKeys.Length; iKey++)
                {
                    // Each constant's value is its own name; for example, a key Title gives a
                    // constant Title with the value Title, so the constant serves as the resource
                    // key.
                    File.AppendAllText(fileName, string.Format("        public const string {0} = \"{1}\";\r\n", strings.Keys[iKey], strings.Keys[iKey]));
                }

                File.AppendAllText(fileName, "\r\n        internal static NameValueCollection defaultStrings = new NameValueCollection();\r\n");

                // The generated InitTable fills defaultStrings, and it must run before the
                // generated GetString can return any default.
                File.AppendAllText(fileName, "\r\n        public static void InitTable()\r\n{\r\n");
                for (int iKey = 0; iKey < strings.AllKeys.Length; iKey++)
                {
                    // Backslashes are escaped before quotes, so the backslashes added in front of
                    // quotes are not doubled again; for example, a\"b in the source text is
                    // written as a\\\"b.
                    File.AppendAllText(fileName, string.Format("            defaultStrings.Add({0}, \"{1}\");\r\n", strings.Keys[iKey], strings[iKey].Replace("\\", "\\\\").Replace("\"", "\\\"")));
                }
                File.AppendAllText(fileName, "        }\r\n");

                File.AppendAllText(fileName, "    }\r\n");
                File.AppendAllText(fileName, "}\r\n");
            }
        }

		/// <summary>
		/// Attempts to set up a property for a specific ChangeInfo object.
		/// </summary>
		/// <param name="info">The ChangeInfo object that will have a property changed.</param>
		/// <param name="propertyName">The name of the property to change.</param>
        /// <param name="resources">The Resource Manager</param>
        private void SetProperty(ChangeInfo info, string propertyName, ResourceManager resources)
		{
			// With a live value, reads the object stored under base name, control name and
			// property from the shared manager in m_culture, converts it to the property type and
			// assigns it. With a null value, it only reads from the form's own resources. Lookup
			// errors are swallowed, while only an AmbiguousMatchException is caught at the outer
			// level.
			try
			{
				PropertyInfo prop = info.Type.GetProperty(propertyName);
				if(prop != null)
				{
					string Id = info.Name;
					// Get the object with the foo's current type.
					object obj = null;
                    try
                    {
                        if (info.Value == null)
                        {
				            obj = resources.GetObject(Id + "." + propertyName);
				        }
				        else
				        {
				            obj = rm.GetObject(resources.BaseName  + "." + Id + "." + propertyName, m_culture);
				        }
                    }
                    catch
                    {
                    }
					// Nothing is assigned unless a resource was found and there is a live object
					// to assign it to.
					if(obj != null && info.Value != null)
					{
						// Set it to the value obtained from the Resource using the
						// converted type.
						prop.SetValue(info.Value, Convert.ChangeType(obj, prop.PropertyType), null);
					}
				}
			}
            catch (AmbiguousMatchException ex)
            {
                Console.WriteLine(ex.ToString());
            }
		}
		
        /// <summary>
        /// The selected indices are saved before the items are cleared and added again. They are
        /// restored only for unsorted lists, because a sorted list may reorder the translated
        /// items, and the old indices would then point at different entries.
        /// </summary>
        private void ReloadListBoxItems(ListBox listBox, ResourceManager resources)
        {
            if (listBox.Items.Count > 0)
            {
                // copy selected indices and items
                int[] selectedIndices = new int[listBox.SelectedIndices.Count];
                listBox.SelectedIndices.CopyTo(selectedIndices, 0);
                ReloadItems(listBox.Name, listBox.Items, listBox.Items.Count, resources);
                // re-select indices if not sorted
                if (!listBox.Sorted)
                {
                    for (int iIndex = 0; iIndex < selectedIndices.Length; iIndex++)
                    {
                        listBox.SetSelected(selectedIndices[iIndex], true);
                    }
                }
            }
        }

        /// <summary>
        /// A saved index of -1 is restored as no selection. Sorted boxes keep whatever selection
        /// the reload leaves them with.
        /// </summary>
        private void ReloadComboBoxItems(ComboBox comboBox, ResourceManager resources)
        {
            if (comboBox.Items.Count > 0)
            {
                // copy selected indices and items
                int selectedIndex = comboBox.SelectedIndex;
                ReloadItems(comboBox.Name, comboBox.Items, comboBox.Items.Count, resources);
                // re-select indices if not sorted
                if (!comboBox.Sorted)
                {
                    comboBox.SelectedIndex = selectedIndex;
                }
            }
        }

        /// <summary>
        /// The same steps as the ComboBox overload, applied to the items of a ToolStripComboBox.
        /// </summary>
        private void ReloadComboBoxItems(ToolStripComboBox comboBox, ResourceManager resources)
        {
            if (comboBox.Items.Count > 0)
            {
                // copy selected indices and items
                int selectedIndex = comboBox.SelectedIndex;
                ReloadItems(comboBox.Name, comboBox.Items, comboBox.Items.Count, resources);
                // re-select indices if not sorted
                if (!comboBox.Sorted)
                {
                    comboBox.SelectedIndex = selectedIndex;
                }
            }
        }

        /// <summary>
        /// The same steps, applied to the items of a DomainUpDown.
        /// </summary>
        private void ReloadUpDownItems(DomainUpDown domainUpDown, ResourceManager resources)
        {
            if (domainUpDown.Items.Count > 0)
            {
                // copy selected indices and items
                int selectedIndex = domainUpDown.SelectedIndex;
                ReloadItems(domainUpDown.Name, domainUpDown.Items, domainUpDown.Items.Count, resources);
                // re-select indices if not sorted
                if (!domainUpDown.Sorted)
                {
                    domainUpDown.SelectedIndex = selectedIndex;
                }
            }
        }

        /// <summary>
        /// Looks up node objects in the form's own resources, not the shared manager, using
        /// m_culture. For a tree named tv, it tries tv.Nodes and then tv.Nodes.Nodes for the first
        /// node, and the later nodes use that same key with the index appended, such as
        /// tv.Nodes.Nodes1. If no first node is found, the tree is left untouched.
        /// </summary>
        private void ReloadTreeViewNodes(TreeView treeView, ResourceManager resources)
        {
            if (treeView.Nodes.Count > 0)
            {
                // TreeNodeColelction cannot be prepopulated
                // assume first node has own resource key
                // all other nodes are children with relative keys
                string key = treeView.Name + ".Nodes";
                TreeNode[] nodes = new TreeNode[treeView.Nodes.Count];
                nodes[0] = (TreeNode)resources.GetObject(key, m_culture);
                if (nodes[0] == null)
                {
                    key += ".Nodes";
                    nodes[0] = (TreeNode)resources.GetObject(key, m_culture);
                }
                if (nodes[0] != null)
                {
                    for (int iNode = 1; iNode < treeView.Nodes.Count; iNode++)
                    {
                        // A node without its own key is kept as it is.
                        nodes[iNode] = (TreeNode)resources.GetObject(key + iNode.ToString(), m_culture) ?? treeView.Nodes[iNode];
                    }
                    // creating a new instance of TreeNodeCollection
                    // is impossible, so clear and add
                    treeView.Nodes.Clear();
                    treeView.Nodes.AddRange(nodes);
                }
            }
        }

		/// <summary>
		/// Retrieves and sets the items contained in a IList type object.
		/// </summary>
		/// <param name="controlName">The name of the control.</param>
		/// <param name="list">The object containing the items.</param>
		/// <param name="itemsNumber">The number of the items.</param>
        /// <param name="resources">The Resource Manager</param>
        private void ReloadItems(string controlName, IList list, int itemsNumber, ResourceManager resources)
		{
			// The copy is taken because LocalizeItems clears the live list before it adds items
			// back.
			if(list.Count > 0)
			{
				// make a copy
				object[] items = new object[list.Count];
				list.CopyTo(items, 0);
				// localize
				LocalizeItems(controlName, list, items, resources);
			}
		}

        /// <summary>
        /// Set the items from the Resource Manager in the dialog.
        /// </summary>
        /// <param name="baseName">The base name of the item group</param>
        /// <param name="list">The list to work on</param>
        /// <param name="tokens">The token definitions</param>
        /// <param name="crm">The Resource Manager</param>
        protected void LocalizeItems(string baseName, IList list, object[] tokens, ResourceManager crm)
        {
            // The list is emptied first and rebuilt in the original order. For a control cb, item
            // 0 uses the key cb.Items and item 1 uses cb.Items1.
            list.Clear();
            object obj;
            string strName;
            string strType;
            string result;
            for (int i = 0; i < tokens.Length; i++)
            {
                obj = tokens[i];
                result = string.Empty;
                if (obj is string)
                {
                    strName = baseName + ".Items";
                    if (i > 0)
                    {
                        strName += i.ToString();
                    }

                    strType = obj.ToString();
                    result = GetSafeString(crm, strName, strType);
                    if (result == null)
                    {
                        result = string.Empty;
                    }
                }

                // Items that are not strings, and strings without a translation, are added back
                // unchanged.
                if (result.Length > 0)
                {
                    list.Add(result);
                }
                else
                {
                    list.Add(obj);
                }
            }
        }

        /// <summary>
        /// Probes the keys baseName.Items, baseName.Items1, baseName.Items2 and so on. Because the
        /// fallback value is empty, the loop ends at the first key that has no translation in the
        /// shared manager, and that key is recorded as missing only if its lookup throws.
        /// </summary>
        private void ExtractItems(ResourceManager crm, string baseName)
        {
            string key;
            string value;
            int iterator = 0;
            do
            {
                value = string.Empty;
                key = baseName + ".Items";
                if (iterator > 0)
                {
                    key += iterator.ToString();
                }
                value = GetSafeString(crm, key, string.Empty);
                iterator++;
            } while (value != null && value.Length != 0);
        }

        /// <summary>
        /// Looks up a property's text in several steps. It first reads the invariant value from the
        /// form's own resources under control.Property, then falls back to the live property value.
        /// It returns an empty value at once, and otherwise asks the shared manager under the base
        /// name prefix. If no translation exists, it returns the original text and records it once.
        /// For example, button btnOk with the text OK on form Demo.MainForm is looked up as
        /// Demo.MainForm.btnOk.Text.
        /// </summary>
        private string GetSafeString(ChangeInfo info, ResourceManager crm, string name)
        {
            string res = null;
            string temp = null;
            string key = info.Name + "." + name;
            try
            {
                temp = crm.GetString(key, CultureInfo.InvariantCulture);
            }
            catch
            {
            }
            PropertyInfo prop;
            if (temp == null)
            {
                prop = info.Type.GetProperty(name, typeof(string));
                if (prop != null && info.Value != null)
                {
                    temp = (string)prop.GetValue(info.Value, null);
                }
            }

            // Blank texts are returned as they are, so they are never translated or recorded. A
            // null value continues, and it can end as a null result.
            if (temp != null && temp.Length == 0)
            {
                return temp;
            }
            // Properties of the form itself are keyed by the property name alone, for example
            // Demo.MainForm.Text.
            if (info.Name.Equals("$this"))
            {
                key = name;
            }
            else if (info.Name.IndexOf("$this") >= 0)
            {
                key = name;
            }

            key = crm.BaseName + "." + key;
            res = null;
            try
            {
                res = rm.GetString(key);
                // Only the result of this culture-specific lookup is kept. An exception from
                // either lookup leaves res null.
                res = rm.GetString(key, m_culture);
            }
            catch (Exception)
            {
            }
            // A fallback is recorded only when there is non-empty original text to report.
            if (res == null && temp != null && temp.Length > 0)
            {
                res = temp;
                if (!missing.ContainsKey(key))
                {
                    // The name match is case-insensitive. For Text, the control's Font is recorded
                    // with it, but only when the type has a writable Font property; otherwise
                    // nothing goes to the writer for this key, although the key is still added to
                    // missing below.
                    if (String.Compare(name, "Text", true) == 0)
                    {
                        prop = info.Type.GetProperty("Font", typeof(Font));
                        if (prop != null && prop.CanWrite)
                        {
                            Font tempF = null;
                            try
                            {
                                // When Value is null, as it is during extraction, reading the font
                                // throws, and the font is recorded as null.
                                tempF = (Font)prop.GetValue(info.Value, null);
                            }
                            catch { }
                            XmlWriter.AddResource(key, temp, tempF, temp);
                        }
                    }
                    else
                    {
                        XmlWriter.AddResource(key, temp, (Font)null, temp);
                    }
                    missing.Add(key, temp);
                }
            }
            return res;
        }

        /// <summary>
        /// Retrieve the value for the given key from the resources.  If the given key is not found in the resources, default to the current value.
        /// </summary>
        /// <param name="resources"></param>
        /// <param name="name"></param>
        /// <param name="currentValue"></param>
        /// <returns></returns>
        private string GetSafeString(ResourceManager resources, string name, string currentValue)
        {
            // Translates a key that has no control entry, such as a list item or tooltip key,
            // through the shared manager under the base name prefix in m_culture. A key is
            // recorded as missing only when a lookup throws; a plain null result simply falls back
            // to the current value.
            string res = null;
            try
            {
                // The invariant result is discarded, but if this lookup throws, the catch below
                // records the key as missing.
                if (resources != null)
                    resources.GetString(name, CultureInfo.InvariantCulture);
                res = rm.GetString(resources.BaseName + "." + name, m_culture);
            }
            catch (Exception)
            {
                string key = resources.BaseName + "." + name;
                if (!missing.ContainsKey(key))
                {
                    XmlWriter.AddResource(key, currentValue, (Font)null, currentValue);
                    missing.Add(key, currentValue);
                }
            }
            if (res == null)
            {
                res = currentValue;
            }
            return res;
        }

		/// <summary>
		/// Simple class used in the traversal of all the form controls and properties.
		/// </summary>
		protected class ChangeInfo
		{
			private string name;
			/// <summary>
			/// Null for the entries built by ExtractResources, which work from types alone.
			/// </summary>
			private object value;
			private System.Type type;

			/// <summary>
			/// The name of the control or form.
			/// </summary>
			public string Name
			{ get{ return name; } }

			/// <summary>
			/// The value of the control or form.
			/// </summary>
			public object Value
			{ get{ return value; } }

			/// <summary>
			/// The type of the control or form.
			/// </summary>
			public System.Type Type
			{ get{ return type; } }

			/// <summary>
			/// Constructor.
			/// </summary>
			/// <param name="name">The name of the control or form.</param>
			/// <param name="value">The value of the control or form.</param>
			/// <param name="type">The type of the control or form.</param>
			public ChangeInfo(string name, object value, System.Type type)
			{
				this.name = name;
				this.value = value;
				this.type = type;
			}
		}

        #endregion
    }
}
