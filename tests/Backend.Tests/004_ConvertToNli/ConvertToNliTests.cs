/*
 * Runs the ConvertToNli program in-process through its entry point, capturing console output. It
 * converts a Purview-style CSV into an .nli zip, then checks the zip's image_contents.xml, its
 * Native entries and the progress lines printed. The constructor builds an export folder of
 * natives, plus files beside and outside it. Convert writes Items.csv under the fixed header, runs
 * PurviewCsvToNli and returns the open archive, which the caller must dispose. FolderOf and Doc
 * read a document's folder chain and its document element.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Xunit;

namespace Backend.Tests.ConvertToNli
{
    /// <summary>ConvertToNli run through its Main, as the README starts it (its console output read: no test runs beside it).</summary>
    [Collection(Backend.Tests.RelativityTransfer.RunApartCollection.Name)]
    public class ConvertToNliTests : IDisposable
    {
        /// <summary>
        /// There are eight columns. Each test row supplies eight fields in this order, with empty
        /// fields written as adjacent commas.
        /// </summary>
        const string Header = "File_ID,Family_ID,Native_file_name,Doc_title,Email_subject,Compound_path,Export_native_path,Email_date_sent";
        readonly string dir = Path.Combine(Path.GetTempPath(), "nli-" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// The export is dir/a/export. beside.txt in dir/a and outside.txt in dir lie outside it,
        /// for the native-path theory.
        /// </summary>
        string export => Path.Combine(dir, "a", "export");

        public ConvertToNliTests()
        {
            // The natives are NativeFiles/report.pdf, plus sub/mail.eml and sub/att.docx. CSV rows
            // name them by paths relative to the export.
            Directory.CreateDirectory(Path.Combine(export, "NativeFiles", "sub"));
            File.WriteAllText(Path.Combine(export, "NativeFiles", "report.pdf"), "pdf body");
            File.WriteAllText(Path.Combine(export, "NativeFiles", "sub", "mail.eml"), "mail body");
            File.WriteAllText(Path.Combine(export, "NativeFiles", "sub", "att.docx"), "attachment");
            File.WriteAllText(Path.Combine(dir, "a", "beside.txt"), "beside the export");
            File.WriteAllText(Path.Combine(dir, "outside.txt"), "outside the export");
        }

        public void Dispose() => Directory.Delete(dir, true);

        static string Run(params string[] args)
        {
            StringWriter output = new StringWriter();
            TextWriter console = Console.Out;
            // Console.Out is swapped for a StringWriter. The finally restores it even if Main
            // throws.
            Console.SetOut(output);
            // Main is static, so the target is null, and the argument array is wrapped as the
            // single element of the parameters array.
            try { Assembly.Load("ConvertToNli").EntryPoint.Invoke(null, new object[] { args }); }
            finally { Console.SetOut(console); }
            return output.ToString();
        }

        /// <summary>Converts the rows and returns the console output and the archive's contents XML.</summary>
        (string output, XDocument contents, ZipArchive nli) Convert(params string[] rows)
        {
            string csv = Path.Combine(export, "Items.csv");
            File.WriteAllLines(csv, new[] { Header }.Concat(rows));
            // The arguments are mode, source CSV, destination folder and export name, so the
            // archive is written to out/items.nli.
            string output = Run("PurviewCsvToNli", csv, Path.Combine(dir, "out"), "items");
            ZipArchive nli = ZipFile.OpenRead(Path.Combine(dir, "out", "items.nli"));
            // The entry name contains a backslash and is looked up exactly. The using closes only
            // the entry stream; the archive stays open for the caller.
            using (Stream s = nli.GetEntry("._metadata\\image_contents.xml").Open())
                return (output, XDocument.Load(s), nli);
        }

        /// <summary>
        /// Finds the single Document with this DocId under Folders and takes its Folder ancestors.
        /// It reverses them from nearest-first to root-first and joins their FolderName values,
        /// giving for example Documents/Mailbox/Inbox/2021.
        /// </summary>
        static string FolderOf(XDocument contents, string docId) => string.Join("/",
            contents.Descendants("Folders").Descendants("Document").Single(d => (string)d.Attribute("DocId") == docId)
                .Ancestors("Folder").Reverse().Select(f => (string)f.Attribute("FolderName")));

        /// <summary>
        /// Document elements under Documents carry the id in a DocID attribute, with different
        /// casing from the DocId used in the folder tree.
        /// </summary>
        static XElement Doc(XDocument contents, string docId) =>
            contents.Descendants("Documents").Elements("Document").Single(d => (string)d.Attribute("DocID") == docId);

        [Fact]
        public void P1_FewerThanFourArguments_PrintUsageAndWriteNothing()
        {
            // Only three arguments are passed, so the program prints usage and never creates the
            // destination folder.
            string output = Run("PurviewCsvToNli", Path.Combine(export, "Items.csv"), Path.Combine(dir, "out"));

            Assert.StartsWith("usage: ConvertToNli PurviewCsvToNli <sourceCsv> <destinationFolder> <exportName>", output);
            Assert.False(Directory.Exists(Path.Combine(dir, "out")));
        }

        [Fact]
        public void P2_PurviewCsv_BecomesNliWithFoldersFamiliesNativesAndLoadFile()
        {
            // F2 and F3 share family FAM2. F4 names gone.xlsx, which does not exist on disk.
            var (output, contents, nli) = Convert(
                @"F1,FAM1,report.pdf,Quarterly report,,Site/Shared Documents/Reports/report.pdf,NativeFiles\report.pdf,",
                @"F2,FAM2,mail.eml,,Hello,Mailbox/Inbox/2021/mail.eml,NativeFiles\sub\mail.eml,2021-03-04T10:00:00Z",
                @"F3,FAM2,att.docx,,,Mailbox/Inbox/2021/mail.eml/att.docx,NativeFiles\sub\att.docx,",
                @"F4,FAM3,gone.xlsx,,,Mailbox/Inbox/Archive/gone.xlsx,NativeFiles\gone.xlsx,");
            using (nli)
            {
                Assert.Contains("ExportPath," + Path.Combine(dir, "out", "items.nli"), output);
                // The checked lines start after the ExportPath line. For F4, the DetailedWarning
                // and Warning lines come before its Progress line.
                Assert.Equal(new[] { "Progress,1", "Progress,2", "Progress,3", @"DetailedWarning,4,Missing native file NativeFiles\gone.xlsx", "Warning,4", "Progress,4" },
                    output.Split(new[] { Environment.NewLine }, StringSplitOptions.RemoveEmptyEntries).SkipWhile(l => !l.StartsWith("ExportPath")).Skip(1));

                // Nested folders come from Compound_path; the family's second row sits under its head.
                Assert.Equal("Documents/Site/Shared Documents/Reports", FolderOf(contents, "F1"));
                Assert.Equal("Documents/Mailbox/Inbox/2021", FolderOf(contents, "F2"));
                // F3 belongs to F2's family, so it sits in a folder named after the head's
                // File_ID, F2.
                Assert.Equal("Documents/Mailbox/Inbox/2021/F2", FolderOf(contents, "F3"));
                Assert.Equal("Documents/Mailbox/Inbox/Archive", FolderOf(contents, "F4"));

                // The name is the title, else the e-mail subject, else the native file name.
                Assert.Equal("Documents/Site/Shared Documents/Reports/Quarterly report", (string)Doc(contents, "F1").Descendants("LocationURI").Single());
                Assert.EndsWith("/2021/Hello", (string)Doc(contents, "F2").Descendants("LocationURI").Single());
                Assert.EndsWith("/F2/att.docx", (string)Doc(contents, "F3").Descendants("LocationURI").Single());

                // Each native is stored as Native/ followed by its File_ID. F4's entry exists but
                // is empty.
                foreach (var (id, body) in new[] { ("F1", "pdf body"), ("F2", "mail body"), ("F3", "attachment"), ("F4", "") })
                    using (StreamReader r = new StreamReader(nli.GetEntry("Native/" + id).Open()))
                        Assert.Equal(body, r.ReadToEnd());

                Assert.Equal("Missing native file", (string)Doc(contents, "F4").Descendants("Packaging_Error").Single());
                Assert.Empty(Doc(contents, "F1").Descendants("Packaging_Error"));
                Assert.Equal("2021-03-04T10:00:00Z", (string)Doc(contents, "F2").Descendants("Email_date_sent").Single());
                // ToDictionary would throw if two Field elements shared a Name.
                var fields = contents.Descendants("Field").ToDictionary(f => (string)f.Attribute("Name"), f => (string)f.Attribute("DataType"));
                Assert.Equal("stDateTime", fields["Email_date_sent"]);
                Assert.Equal("stString", fields["Compound_path"]);
                // The field named "Packaging Error", with a space, carries the key Packaging_Error
                // that document elements use.
                Assert.Equal("Packaging_Error", (string)contents.Descendants("Field").Single(f => (string)f.Attribute("Name") == "Packaging Error").Attribute("Key"));
                Assert.NotNull(nli.GetEntry("._metadata\\image_metadata.xml"));
            }
        }

        /// <summary>
        /// These cases trace as follows. The Teams path loses its ";" and its last two segments. In
        /// the URL, the "//" after "https:" becomes "__" and the file name drops. A bare file name
        /// leaves only Documents.
        /// </summary>
        [Theory]
        [InlineData("M365 Services/Teams/Chan;nel/Chat/2021/message", "Documents/M365 Services/Teams/Channel/Chat")]
        [InlineData("https://site/lib/doc.docx", "Documents/https:__site/lib")]
        [InlineData("doc.docx", "Documents")]
        public void CompoundPath_GivesTheDocumentsFolder(string compoundPath, string folder)
        {
            var (_, contents, nli) = Convert(@"F1,FAM1,doc.docx,,," + compoundPath + @",NativeFiles\report.pdf,");
            // Only the contents XML is checked, so the archive is closed at once.
            nli.Dispose();

            Assert.Equal(folder, FolderOf(contents, "F1"));
        }

        /// <summary>
        /// The ..\..\outside.txt case resolves to a file that exists, yet it is expected to be
        /// reported. beside.txt and the empty path are expected not to be.
        /// </summary>
        [Theory]
        [InlineData("beside.txt", false)]
        [InlineData(@"..\..\outside.txt", true)]
        [InlineData("", false)]
        public void Native_MissingOrOutsideTheExport_IsReported(string nativePath, bool reported)
        {
            var (output, contents, nli) = Convert("F1,FAM1,doc.docx,,,Box/doc.docx," + nativePath + ",");
            nli.Dispose();

            // The warning text repeats the native path exactly as the row gave it.
            Assert.Equal(reported, output.Contains("DetailedWarning,1,Missing native file " + nativePath));
            Assert.Equal(reported, Doc(contents, "F1").Descendants("Packaging_Error").Any());
        }
    }
}
