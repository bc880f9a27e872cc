using System;
using System.IO;

namespace GarroVik.Tools2.Utilities
{
    /// <summary>
    /// File helpers used by clsZipFileHandler.
    /// </summary>
    public class clsFileSystem
    {
        /// <summary>
        /// Deletes the file; true when it is gone afterwards, false when it could not be deleted.
        /// </summary>
        public static bool DeleteFile(string strFilePath)
        {
            try
            {
                File.Delete(strFilePath);
                return !File.Exists(strFilePath);
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
