/*
 * Builds small string tables as Strings.txt files under a fresh temporary folder, points the
 * static Localizer at that folder, and checks lookups, form localization and the translator tools.
 * Initialize must come before every lookup because it replaces the process-wide resource manager.
 * SaveMissing writes the keys that earlier calls failed to find as a ContactXML file, which Read
 * deserializes again. CultureSettings is checked on its own, through its own file.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Serialization;
using Xunit;

namespace Localization.Tests
{
    /// <summary>
    /// Localizer keeps one resource manager for the process, so each test initializes it on a
    /// folder of its own.
    /// </summary>
    public class LocalizerTests
    {
        private readonly string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

        public LocalizerTests()
        {
            Directory.CreateDirectory(dir);
        }

        /// <summary>
        /// Writes the lines to a file under the test folder, first creating a culture subfolder
        /// when the name has one, and returns the full path.
        /// </summary>
        private string Write(string file, params string[] lines)
        {
            string path = Path.Combine(dir, file);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllLines(path, lines);
            return path;
        }

        private static ContactXML Read(string file)
        {
            using (TextReader reader = File.OpenText(file))
            {
                return (ContactXML)new XmlSerializer(typeof(ContactXML)).Deserialize(reader);
            }
        }

        [Fact]
        public void Strings_AreFoundInTheCultureThenItsParents()
        {
            Write("Strings.txt", "GREETING=Hello there", "FAREWELL=Bye");
            Write(Path.Combine("fr", "Strings.txt"), "GREETING=Bonjour");
            Localizer.Initialize("Strings", dir);

            Assert.True(Localizer.HasResource("GREETING"));
            Assert.Equal("Hello there", Localizer.GetString("GREETING", CultureInfo.InvariantCulture));
            // fr-CA has no file of its own, so the lookup falls back to fr. FAREWELL is missing
            // from fr as well and comes from the root file.
            Assert.Equal("Bonjour", Localizer.GetString("GREETING", new CultureInfo("fr-CA")));
            Assert.Equal("Bye", Localizer.GetString("FAREWELL", new CultureInfo("fr")));
            Assert.Null(Localizer.GetString("MISSING"));
            Assert.True(File.Exists(Path.Combine(dir, "fr", "Strings.xml")));

            // A root file that does not read leaves the strings unfound.
            Write(Path.Combine("broken", "Strings.xml"), "<ContactXML>");
            Localizer.Initialize("Strings", Path.Combine(dir, "broken"));
            Assert.Null(Localizer.GetString("GREETING"));
        }

        [Fact]
        public void LocalizeForm_SetsTheCulturesTextsAndRecordsWhatIsMissing()
        {
            Write("Strings.txt", "SampleForm.Text=Example");
            Write(Path.Combine("de", "Strings.txt"),
                "SampleForm.Text=Beispiel",
                "SampleForm.okButton.Text=Gut",
                "SampleForm.nameBox.Text=never",
                "SampleForm.sizeBox.Items=Klein");
            Localizer.Initialize("Strings", dir);
            SampleForm form = new SampleForm();

            Localizer.LocalizeForm(form, new CultureInfo("de"));

            Assert.Equal("Beispiel", form.Text);
            // Controls come back in Controls order. The button takes Gut, and the label keeps Name
            // because de lacks it. The text box keeps its typed text even though de lists one for
            // it.
            Assert.Equal(new[] { "Gut", "Name", "typed" }, form.Controls.Cast<System.Windows.Forms.Control>().Select(c => c.Text));
            Assert.Equal("Klein", form.sizeBox.Items[0]);
            SampleForm plain = new SampleForm();
            // With no culture passed, the test expects the root text.
            new Localizer().ChangeFormLanguage(plain);
            Assert.Equal("Example", plain.Text);
            string missing = Path.Combine(dir, "Missing.xml");
            Localizer.SaveMissing(missing);
            ExtensionItem item = Read(missing).ContactItems[0].Extensions.Single(e => e.name == "SampleForm.nameLabel.Text");
            // The label's untranslated key is recorded with its current text as the value to
            // translate.
            Assert.Equal("Name", item.Text);
        }

        [Fact]
        public void TranslatorTools_NumberTheStringsAndRecordKeysWithoutTranslation()
        {
            Write("Strings.txt", "A=Alpha", "B=Beta");
            Localizer.Initialize("Strings", dir);
            string numbered = Path.Combine(dir, "Test.xml");
            Localizer.GenerateTest(numbered);
            // GenerateTest puts one character in front of each text. Sorting on the rest pairs the
            // texts with Alpha and Beta, and the prefixes turn out to be 0 and 1.
            var texts = Read(numbered).ContactItems[0].Extensions.Select(e => e.Text).OrderBy(t => t.Substring(1));
            Assert.Equal(new[] { "Alpha", "Beta" }, texts.Select(t => t.Substring(1)));
            Assert.Equal(new[] { '0', '1' }, texts.Select(t => t[0]).OrderBy(c => c));

            // A folder that does not exist leaves every key unfound, so the two extract calls
            // record the form's resources and the strings class's fields as missing.
            Localizer.Initialize("Strings", Path.Combine(dir, "none"));
            new Localizer().ExtractResources(typeof(SampleForm));
            new Localizer().ExtractLiterals(typeof(SampleStrings));
            string missing = Path.Combine(dir, "Missing.xml");
            Localizer.SaveMissing(missing);
            var names = Read(missing).ContactItems[0].Extensions.Select(e => e.name).ToList();
            Assert.Contains("SampleForm.okButton.Text", names);
            Assert.Contains("SampleForm.sizeBox.Items", names);
            Assert.Contains("WELCOME", names);
            // ExtractLiterals also writes a source file, named after the type's full name, into
            // the working directory. Each field becomes a constant whose value is its key, and the
            // file must compile against System.dll and the Localization assembly.
            Assert.Contains("public const string WELCOME = \"WELCOME\";", File.ReadAllText("Localization.Tests.SampleStrings.cs"));
            var compiled = new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromFile(
                new System.CodeDom.Compiler.CompilerParameters(new[] { "System.dll", typeof(Localizer).Assembly.Location }) { GenerateInMemory = true },
                "Localization.Tests.SampleStrings.cs");
            Assert.Empty(compiled.Errors);

            // With no folder given, the list goes to the working directory.
            string working = Directory.GetCurrentDirectory();
            Directory.SetCurrentDirectory(Directory.CreateDirectory(Path.Combine(dir, "working")).FullName);
            // The private static xmlMissing is taken out for the Initialize call with no folder.
            // The finally block puts it back, along with the working directory, so later code and
            // tests find both as they were.
            FieldInfo writer = typeof(Localizer).GetField("xmlMissing", BindingFlags.NonPublic | BindingFlags.Static);
            object recorded = writer.GetValue(null);
            writer.SetValue(null, null);
            try
            {
                Localizer.Initialize("Strings", null);
                Localizer.SaveMissing();
            }
            finally
            {
                writer.SetValue(null, recorded);
                Directory.SetCurrentDirectory(working);
            }
            Assert.True(File.Exists(Path.Combine(dir, "working", "Missing.xml")));
        }

        [Fact]
        public void CultureSettings_RoundTripTheirFile()
        {
            string file = Path.Combine(dir, "culture.xml");
            // Loading a file that does not exist yields settings with an empty Locale.
            Assert.Equal(string.Empty, CultureSettings.Load(file).Locale);
            CultureSettings settings = new CultureSettings { Locale = "fr-FR", SourcePath = "src", DirectoryName = "fr" };
            settings.SelectedFiles.Add("frmMain.resx");
            settings.Save(file);

            CultureSettings read = CultureSettings.Load(file);
            Assert.Equal(new[] { "fr-FR", "src", "fr", "frmMain.resx" }, new[] { read.Locale, read.SourcePath, read.DirectoryName, read.SelectedFiles[0] });
        }
    }
}
