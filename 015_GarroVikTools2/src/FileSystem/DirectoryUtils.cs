using System;
using System.IO;

namespace GarroVik.Tools2.FileSystem
{
    /// <summary>
    /// Folder checks used by clsSysInfo.
    /// </summary>
    public static class DirectoryUtils
    {
        /// <summary>
        /// True when the current user can create (and remove) a file in the folder; a missing
        /// folder is not writable.
        /// </summary>
        public static bool IsWritable(string folderPath)
        {
            if (!Directory.Exists(folderPath))
                return false;
            try
            {
                string strProbe = Path.Combine(folderPath, Path.GetRandomFileName());
                using (File.Create(strProbe, 1, FileOptions.DeleteOnClose))
                {
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
