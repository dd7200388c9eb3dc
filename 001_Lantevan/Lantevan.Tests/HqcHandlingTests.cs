using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Hcl;
using Xunit;

namespace Lantevan.Tests
{
    public class HqcHandlingTests
    {
        private static readonly XNamespace Ns = "urn:skogforsk:stanford2010";
        private readonly lantevanLib_HqcHandling hqc = new lantevanLib_HqcHandling();

        private static int[] StemKeysOf(string file)
        {
            return XDocument.Load(file).Descendants(Ns + "Stem").Select(s => (int)s.Element(Ns + "StemKey")).ToArray();
        }

        [Fact]
        public void MergeJoinsTheStemsOfTwoPartsUnderTheOriginalName()
        {
            string dir = Hqc.NewFolder();
            Hqc.Write(dir, "1#2#01012026000000_orig.010hqc", Hqc.Xml("M1", "Operator", 1, 2));
            // A key written with leading zeros is still found in its own file.
            Hqc.Write(dir, "3#4#01012026000001_orig.010hqc", Hqc.Xml("M1", "Operator", 3, 4).Replace("<StemKey>3<", "<StemKey>003<"));
            string virhe = "x";

            string result = hqc.mergeHQC_V001(dir, ref virhe, "*_orig.*");

            Assert.Equal("", virhe);
            Assert.Equal("orig.hqc", Path.GetFileName(result.Replace('\\', '/')));
            Assert.Equal(new[] { 1, 2, 3, 4 }, StemKeysOf(Path.Combine(dir, "orig.hqc")).OrderBy(k => k));
        }

        [Fact]
        public void MergeReportsAHeaderMismatchAndLeavesThatPartOut()
        {
            string dir = Hqc.NewFolder();
            Hqc.Write(dir, "1#01012026000000_orig.010hqc", Hqc.Xml("OTHER", "Operator", 1));
            Hqc.Write(dir, "3#01012026000001_orig.010hqc", Hqc.Xml("M1", "Operator", 3));
            string virhe = "";

            hqc.mergeHQC_V001(dir, ref virhe, "*_orig.*");

            Assert.Contains("HQC merging error", virhe);
            Assert.Contains("M1 vs OTHER", virhe);
            Assert.Equal(new[] { 3 }, StemKeysOf(Path.Combine(dir, "orig.hqc")));
        }

        [Fact]
        public void MergeOfASingleFileOnlyRenamesIt()
        {
            string dir = Hqc.NewFolder();
            string part = Hqc.Write(dir, "7#01012026000000_orig.010hqc", Hqc.Xml("M1", "Operator", 7));
            string virhe = "";

            hqc.mergeHQC_V001(dir, ref virhe, "*_orig.*");

            Assert.False(File.Exists(part));
            Assert.Equal(new[] { 7 }, StemKeysOf(Path.Combine(dir, "orig.hqc")));
            Assert.Equal("", hqc.mergeHQC_V001(dir, ref virhe, "*_none.*"));
        }

        [Fact]
        public void FileNameCarriesKeysCategoriesAndTheEncodedOriginalName()
        {
            var categories = new deflogMeasurementCategories { M1 = true };

            string name = hqc.muodostaHQCTiedostonnimi("a_b#c.xml", new List<string> { "5", "7" }, categories, "dir");

            Assert.Matches(@"^5#7#\d{14}_a\[b\]c\.100hqc$", name);
            Assert.Equal("a_b#c.xml", hqc.checkFileName(hqc.checkFileName("a_b#c.xml", 0), 1));
            string longName = hqc.muodostaHQCTiedostonnimi("x.hqc", new List<string> { "5", "6", "7" }, categories, new string('p', 240));
            Assert.StartsWith("5-7#", longName);
        }

        [Fact]
        public void CategoriesAreReadFromTheLogMeasurements()
        {
            string dir = Hqc.NewFolder();
            string measured = Hqc.Write(dir, "m.hqc", Hqc.Xml("M1", "Operator", 5, 6));
            string audited = Hqc.Write(dir, "a.hqc", Hqc.Xml("M1", "Auditor", 9));
            var categories = new deflogMeasurementCategories { M1 = true, M3 = true };

            hqc.getM2M3(measured, ref categories);
            Assert.Equal((false, true, false), (categories.M1, categories.M2, categories.M3));

            var keys = new List<string>();
            hqc.readStemKeysFromFile(audited, ref keys, ref categories, 1);
            Assert.Equal(new[] { "9" }, keys);
            Assert.Equal((false, true, true), (categories.M1, categories.M2, categories.M3));
        }

        [Fact]
        public void ButtEndCoefficientsComeFromTheStemsSpeciesGroup()
        {
            string dir = Hqc.NewFolder();
            string file = Hqc.Write(dir, "m.hqc", Hqc.Xml("M1", "Machine", 5));
            var kertoimet = new List<string> { "old" };

            Assert.True(hqc.haeRungonTyvikertoimet("5", file, kertoimet));
            Assert.Equal(new[] { "0.5", "1.25" }, kertoimet);
            Assert.False(hqc.haeRungonTyvikertoimet("99", file, kertoimet));
            Assert.Empty(kertoimet);
        }
    }
}
