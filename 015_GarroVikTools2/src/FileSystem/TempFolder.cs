/*
 * Creates a uniquely named folder under the system temp path, keeps a locked file open inside it
 * while the object lives, and deletes the whole folder on disposal. The constructor picks the
 * folder through either Path.GetTempPath or the Win32 GetTempPath call, then creates the lock
 * file. Dispose runs UnlockAndDelete, which closes the stream before deleting the folder tree.
 */
using System;
using System.IO;
using System.Text;

namespace GarroVik.Tools2.FileSystem
{
    public class TempFolder : IDisposable
    {
        private FileStream lockedFile;

        [System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint = "GetTempPath")]
        private static extern uint GetTempPath(uint nBufferLength, [System.Runtime.InteropServices.Out] StringBuilder lpBuffer);

        public string FolderPath { get; private set; }

        /// <summary>
        /// Uses the managed Path.GetTempPath route.
        /// </summary>
        public TempFolder(string lockFileName = ".lock") : this(false, lockFileName)
        {
        }

        public TempFolder(bool api, string lockFileName = ".lock")
        {
            if (!api)
            {
                FolderPath = GetUniqueTemporaryFolder();
            }
            else
            {
                FolderPath = GetUniqueTemporaryFolderAPI();
            }

            // Create and lock the lock file to prevent deletion by others
            var lockFilePath = Path.Combine(FolderPath, string.IsNullOrEmpty(lockFileName) ? ".lock" : lockFileName);
            // The stream stays open in lockedFile until UnlockAndDelete closes it.
            lockedFile = File.Create(lockFilePath);
            lockedFile.Lock(0, lockedFile.Length);
        }

        public void Dispose()
        {
            UnlockAndDelete();
        }

        public static string GetUniqueTemporaryFolder()
        {
            string tempFolder = "";
            do
            {
                // Draws new random names until one does not already exist.
                tempFolder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            } while (Directory.Exists(tempFolder));

            Directory.CreateDirectory(tempFolder);
            return tempFolder;
        }

        public static string GetUniqueTemporaryFolderAPI()
        {
            string tempFolder = "";
            StringBuilder result = new StringBuilder(255);
            // The 255-character buffer size is passed as the API's buffer length.
            GetTempPath((uint)result.Capacity, result);
            do
            {
                tempFolder = Path.Combine(result.ToString(), Path.GetRandomFileName());
            } while (Directory.Exists(tempFolder));

            Directory.CreateDirectory(tempFolder);
            return tempFolder;
        }

        public void UnlockAndDelete()
        {
            if (lockedFile != null)
            {
                // Unlock and dispose the lock file to allow deletion
                lockedFile.Unlock(0, lockedFile.Length);
                lockedFile.Close(); // Ensures the file stream is closed
                // Nulling both fields makes a second call, or Dispose after a manual call, do
                // nothing.
                lockedFile = null;
            }

            if (FolderPath != null)
            {
                // The recursive delete also removes the lock file, so its stream must already be
                // closed.
                Directory.Delete(FolderPath, true);
                FolderPath = null;
            }
        }
    }
}
