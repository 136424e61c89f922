/*
 * Writes values into a fresh temporary INI file and reads them back through IniFile's typed
 * readers, then lists and removes names. xUnit builds a new instance for each test, so each test
 * gets its own file.
 */
using System.IO;
using Xunit;

namespace Localization.Tests
{
    public class IniFileTests
    {
        private readonly IniFile ini = new IniFile(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".ini"));

        [Fact]
        public void Values_AreWrittenAndReadBackWithTheirDefaults()
        {
            ini.WriteString("Main", "Title", "End User Pro");
            ini.WriteString("Main", "Count", "42");
            ini.WriteString("Main", "Shown", "True");
            ini.WriteString("Main", "Word", "many");
            ini.WriteString("Main", "Title", "Renamed");

            // Lookups ignore case in both section and key, and the second write of Title replaced
            // the first.
            Assert.Equal("Renamed", ini.ReadString("main", "title"));
            Assert.Equal("fallback", ini.ReadString("Main", "Missing", "fallback"));
            Assert.Equal(42, ini.ReadInteger("Main", "Count", 7));
            Assert.Equal(7, ini.ReadInteger("Main", "Missing", 7));
            // A value that is not a number, such as Word, falls back to the default just as a
            // missing key does.
            Assert.Equal(7, ini.ReadInteger("Main", "Word", 7));
            Assert.True(ini.ReadBoolean("Main", "Shown", false));
            Assert.True(ini.ReadBoolean("Other", "Shown", true));
            Assert.True(ini.ReadBoolean("Main", "Word", true));

            // With a buffer of 4, only three characters come back, so Renamed reads as Ren.
            ini.BufferLength = 4;
            Assert.Equal("Ren", ini.ReadString("Main", "Title"));
        }

        [Fact]
        public void NamesAreListed_AndValuesAndSectionsRemoved()
        {
            ini.WriteString("One", "a", "1");
            ini.WriteString("Two", "b", "2");
            ini.WriteString("Two", "c", "3");
            ini.WriteString("Three", "d", "4");

            // Sections and keys are listed in the order they were first written.
            Assert.Equal(new[] { "One", "Two", "Three" }, ini.GetSectionNames());
            Assert.Equal(new[] { "b", "c" }, ini.GetValueNames("Two"));

            ini.RemoveValue("Two", "b");
            ini.RemoveSection("One");

            Assert.Equal(new[] { "c" }, ini.GetValueNames("Two"));
            Assert.Equal(new[] { "Two", "Three" }, ini.GetSectionNames());
            Assert.Empty(ini.GetValueNames("One"));
            Assert.Equal("4", ini.ReadString("Three", "d"));
        }
    }
}
