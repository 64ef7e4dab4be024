/*
 * Tests the INI reader and writer and the file-name helpers against real files in a temporary
 * directory. xUnit builds a new IoTests for each test, so each test gets its own directory, made
 * in the constructor and deleted with everything in it by Dispose. The INI tests write a file,
 * read it with IniFile, change it, write it and read it back. The file-name test creates files one
 * at a time to move the numeric suffix along.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Common.IO;
using Xunit;

namespace MitaTia.Tap7.Common.Tests
{
    public class IoTests : IDisposable
    {
        /// <summary>
        /// A new Guid in "N" form has no hyphens and differs per instance, so tests running in
        /// parallel never share a folder.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "Tap7CommonTests_" + Guid.NewGuid().ToString("N"));

        public IoTests() { Directory.CreateDirectory(_dir); }
        public void Dispose() { Directory.Delete(_dir, true); }

        [Fact]
        public void IniFileReadModifyWriteRoundTrip()
        {
            var path = Path.Combine(_dir, "T0000012.ini");
            // The first line comes before any section header and is expected back as line one; the
            // comment and blank line check that non-key lines also survive.
            File.WriteAllLines(path, new[] { "tile extents from mapper", "[Task]", "Task ID = 12", "; a comment", "",
                                             "[Facility Data]", "declat=41.5", "FAC_DATUM=NAD83" });
            var ini = new IniFile();
            ini.Read(path);
            // Section and key lookups ignore case: "task" and "TASK ID" find "[Task]" and "Task
            // ID".
            Assert.Equal("12", ini.Section("task")["TASK ID"]);
            ini.Section("FACILITY DATA")["declat"] = "42.25";
            var rdb = ini.AddSection("Results Data Base");
            rdb["Number"] = "1";
            ini.Write(path);

            var back = new IniFile();
            back.Read(path);
            // The unnamed leading part reads back as section "", ahead of the file's sections in
            // order, with the added section last.
            Assert.Equal(new[] { "", "Task", "Facility Data", "Results Data Base" }, back.SectionNames);
            Assert.Equal("42.25", back.Section("Facility Data")["declat"]);
            Assert.Equal("NAD83", back.Section("Facility Data")["fac_datum"]);
            Assert.Equal("1", back.Section("results data base")["Number"]);
            var lines = File.ReadAllLines(path);
            Assert.Equal("tile extents from mapper", lines[0]);
            Assert.Contains("; a comment", lines);
        }

        [Fact]
        public void IniFileMissingSectionIsEmptyAndMissingKeyThrows()
        {
            var path = Path.Combine(_dir, "a.ini");
            File.WriteAllText(path, "[Antenna Data]\nhrec001 = 1| 0.0| -1.0\n");
            var ini = new IniFile();
            ini.Read(path);
            // An absent section comes back as an empty map, not null, and writing into it does not
            // add the section to the file.
            var missing = ini.Section("Quick Coverage");
            Assert.Empty(missing);
            missing["percent"] = "50";
            Assert.DoesNotContain("Quick Coverage", ini.SectionNames);
            Assert.Equal("1| 0.0| -1.0", ini.Section("antenna data")["HREC001"]);
            // Unlike a missing section, a missing key throws instead of giving null or an empty
            // string.
            Assert.Throws<KeyNotFoundException>(() => ini.Section("Antenna Data")["tx_a1gain"]);
            Assert.Throws<FileNotFoundException>(() => ini.Read(Path.Combine(_dir, "none.ini")));
        }

        [Fact]
        public void FileUtilityGivesNextFreeNameAndChecksNames()
        {
            // The extension is accepted with or without its dot; a free name is returned as is,
            // and a taken one gets "_1", then "_2".
            var first = FileUtility.GetNextSafeNameForFile(_dir, "T1", "csv");
            Assert.Equal(Path.Combine(_dir, "T1.csv"), first);
            File.WriteAllText(first, "");
            Assert.Equal(Path.Combine(_dir, "T1_1.csv"), FileUtility.GetNextSafeNameForFile(_dir, "T1", ".csv"));
            File.WriteAllText(Path.Combine(_dir, "T1_1.csv"), "");
            Assert.Equal(Path.Combine(_dir, "T1_2.csv"), FileUtility.GetNextSafeNameForFile(_dir, "T1", "csv"));

            Assert.True(FileUtility.IsValidFilename(Path.Combine(_dir, "new.shp")));
            Assert.False(FileUtility.IsValidFilename(""));
            Assert.False(FileUtility.IsValidFilename(null));
            // A path ending in a separator names a directory, not a file, so it is rejected like
            // null and "".
            Assert.False(FileUtility.IsValidFilename(_dir + Path.DirectorySeparatorChar));
        }
    }
}
