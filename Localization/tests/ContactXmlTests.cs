/*
 * Writes two resources through ContactXmlWriter, deserializes the file with XmlSerializer and
 * reads it back as key-value pairs through ContactXmlReader, so a change on either side shows up
 * here.
 */
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using Xunit;

namespace Localization.Tests
{
    public class ContactXmlTests
    {
        [Fact]
        public void WriterFile_ReadsBackThroughContactXmlReader()
        {
            string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
            ContactXmlWriter writer = new ContactXmlWriter(file);
            writer.AddResource("GREETING", "Hello there");
            // A resource given a font and a comment produces a second pair, keyed with the suffix
            // Font. The comment lands in Contents of the first item's second extension.
            writer.AddResource("frmMain.lblTitle.Text", "Title", new Font("Arial", 10f, FontStyle.Bold), "the title");
            writer.Generate();

            ContactXML data;
            using (TextReader reader = File.OpenText(file))
            {
                data = (ContactXML)new XmlSerializer(typeof(ContactXML)).Deserialize(reader);
            }
            var pairs = new ContactXmlReader(data).GetPairs();

            Assert.Equal("Hello there", pairs["GREETING"]);
            Assert.Equal("Title", pairs["frmMain.lblTitle.Text"]);
            Font font = (Font)pairs["frmMain.lblTitle.Font"];
            Assert.Equal(10f, font.Size);
            Assert.Equal(FontStyle.Bold, font.Style);
            Assert.Equal("the title", data.ContactItems[0].Extensions[1].Contents);
        }
    }
}
