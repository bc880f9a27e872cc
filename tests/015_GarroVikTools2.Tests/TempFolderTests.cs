/*
 * Checks that TempFolder creates a folder under the system temp path that holds the named lock
 * file. Dispose must delete the folder and clear FolderPath, and a second Dispose must not throw.
 */
using System.IO;
using GarroVik.Tools2.FileSystem;
using Xunit;

namespace GarroVik.Tools2.Tests
{
    public class TempFolderTests
    {
        [Fact]
        public void FolderIsHeldByItsLockFileAndRemovedOnDispose()
        {
            var folder = new TempFolder("held.lock");
            string path = folder.FolderPath;
            Assert.StartsWith(Path.GetTempPath(), path);
            Assert.True(File.Exists(Path.Combine(path, "held.lock")));

            folder.Dispose();
            Assert.False(Directory.Exists(path));
            Assert.Null(folder.FolderPath);
            folder.Dispose();
        }
    }
}
