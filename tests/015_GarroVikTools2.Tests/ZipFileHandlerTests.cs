/*
 * Round-trips text and files through clsZipFileHandler. It covers password-protected text entries
 * on disk and in memory, the error code of a failed load, extracting an inner file to the temp
 * folder, and refusing an entry name that points outside that folder. xUnit creates a new instance
 * for each fact, so each fact gets its own empty folder from the constructor and loses it in
 * Dispose.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GarroVik.Tools2.Utilities;
using Xunit;
using Errors = GarroVik.Tools2.Utilities.clsZipFileHandler.enCommunicationErrors;

namespace GarroVik.Tools2.Tests
{
    public class ZipFileHandlerTests : IDisposable
    {
        /// <summary>
        /// A Guid makes the folder name unique, so different runs never share a folder.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "tools2zip_" + Guid.NewGuid().ToString("N"));

        public ZipFileHandlerTests() { Directory.CreateDirectory(dir); }

        public void Dispose() { Directory.Delete(dir, true); }

        [Fact]
        public void SavedTextLoadsBackWithItsPassword()
        {
            string zip = Path.Combine(dir, "license.zip");
            // Text with umlauts checks that the entry survives encoding and decoding unchanged.
            Assert.Equal(Errors.OK, clsZipFileHandler.SaveZipFile("<license>Grüße</license>", zip, "license.xml", "secret"));

            string text = null;
            // The path is passed wrapped in double quotes, which LoadZipFile must accept.
            Assert.Equal(Errors.OK, clsZipFileHandler.LoadZipFile(ref text, "\"" + zip + "\"", "license.xml", "secret"));
            Assert.Equal("<license>Grüße</license>", text);

            byte[] data = null;
            // An entry saved with an empty password loads back with an empty password through the
            // byte-array overload.
            Assert.Equal(Errors.OK, clsZipFileHandler.SaveZipFileToMemory("in memory", zip, "m.xml", "", ref data));
            Assert.Equal(Errors.OK, clsZipFileHandler.LoadZipFile(ref text, data, "m.xml", ""));
            Assert.Equal("in memory", text);
        }

        [Fact]
        public void LoadReportsReadErrorForWrongEntryWrongPasswordOrMissingFile()
        {
            string zip = Path.Combine(dir, "a.zip");
            clsZipFileHandler.SaveZipFile("data", zip, "a.xml", "secret");
            // The variable is preset so the test can see that a failed load leaves the ref
            // argument as it was.
            string text = "unchanged";

            // A missing entry, a wrong password and a missing zip file all give the same
            // FILE_READ_ERROR.
            Assert.Equal(Errors.FILE_READ_ERROR, clsZipFileHandler.LoadZipFile(ref text, zip, "b.xml", "secret"));
            Assert.Equal(Errors.FILE_READ_ERROR, clsZipFileHandler.LoadZipFile(ref text, zip, "a.xml", "wrong"));
            Assert.Equal(Errors.FILE_READ_ERROR, clsZipFileHandler.LoadZipFile(ref text, Path.Combine(dir, "none.zip"), "a.xml", ""));
            Assert.Equal("unchanged", text);
        }

        [Fact]
        public void InnerFileOfAZipIsExtractedToTheTempFolder()
        {
            // The Guid in the name keeps the extracted copy from clashing with other files in the
            // temp folder, where it lands under its bare file name.
            string source = Path.Combine(dir, "param_" + Guid.NewGuid().ToString("N") + ".lpt");
            File.WriteAllText(source, "Version=3");
            string zip = Path.Combine(dir, "params.zip");
            Assert.True(clsZipFileHandler.CreateZip(new List<string> { source }, zip));

            string path = zip, inner = null;
            // With "lpt" as the wanted extension, the single .lpt entry is found. path is replaced
            // by the extracted copy, and inner receives the entry name.
            Assert.Equal(Errors.OK, clsZipFileHandler.GetInnerFileFromZIPFile(ref path, ref inner, new[] { "lpt" }));
            Assert.Equal(Path.GetFileName(source), inner);
            Assert.Equal(Path.Combine(Path.GetTempPath(), inner), path);
            Assert.Equal("Version=3", File.ReadAllText(path));
            // The extracted copy remains in the temp folder after the call, so the test removes
            // it.
            File.Delete(path);

            // A path that is no zip stays as it is; an empty one counts as cancelled.
            path = source;
            Assert.Equal(Errors.OK, clsZipFileHandler.GetInnerFileFromZIPFile(ref path, ref inner, new[] { "lpt" }));
            Assert.Equal(source, path);
            path = "";
            Assert.Equal(Errors.USER_CANCEL, clsZipFileHandler.GetInnerFileFromZIPFile(ref path, ref inner, new[] { "lpt" }));
        }

        [Fact]
        public void EntryThatLeavesTheTempFolderIsNotExtracted()
        {
            string zip = Path.Combine(dir, "evil.zip");
            // The leading "../" makes a combination with the temp path point at the temp folder's
            // parent.
            var entry = new clsZipFileHandler.SZipFileData { FileName = "../evil_" + Guid.NewGuid().ToString("N") + ".txt", Data = new byte[] { 65 } };
            Assert.True(clsZipFileHandler.CreateZip(new List<clsZipFileHandler.SZipFileData> { entry }, zip));
            // The entry is stored under its name exactly as given, so the refusal can only come
            // from the extraction step.
            Assert.True(clsZipFileHandler.IsFileInZipFile(zip, entry.FileName));

            string temp = "untouched";
            // Extraction reports false, and no file may appear at the place the entry name points
            // to.
            Assert.False(clsZipFileHandler.ExtractInnerFileToTempFile(zip, entry.FileName, ref temp));
            Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), entry.FileName)));
        }

        [Fact]
        public void SaveToMemoryNeedsNoZipFileOnDisk()
        {
            byte[] data = null;
            string text = null;
            // The given zip path does not exist, yet the data still comes back in memory and
            // loads.
            Assert.Equal(Errors.OK, clsZipFileHandler.SaveZipFileToMemory("in memory", Path.Combine(dir, "none.zip"), "m.xml", "", ref data));
            Assert.Equal(Errors.OK, clsZipFileHandler.LoadZipFile(ref text, data, "m.xml", ""));
            Assert.Equal("in memory", text);
        }
    }
}
