/*
 * Wraps SharpZipLib to pack and unpack ZIP archives. It handles single-entry, password-protected
 * text payloads kept in memory or on disk, multi-file archives built from disk files or in-memory
 * buffers, and the listing, lookup and extraction of single entries. The save and load wrappers
 * turn the int results of the compress/decompress pair into enCommunicationErrors values, where
 * zero is success and every failure is negative. Picking an inner file first lists the matching
 * entries, showing a selection dialog when more than one exists, then copies the chosen entry to
 * the temporary folder through ExtractThisFile. Every sequential reader sets the library's static
 * ZipStrings.CodePage to 850 and passes the same code page to its ZipInputStream, while the
 * single-entry text payload is encoded and decoded with Encoding.Default on both sides.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ICSharpCode.SharpZipLib.Checksum;
using ICSharpCode.SharpZipLib.Zip;
using GarroVik.Tools2.UserControls;
using System.Text;

namespace GarroVik.Tools2.Utilities
{
    /// <summary>
    /// This class holds all the Zip File Handling methods.
    /// </summary>
    public class clsZipFileHandler
    {
        #region "Public Constants"
        /// <summary>
        /// Stored without a leading dot. CheckAndGetFileFromZIPFile strips dots from both sides
        /// before an exact, case-sensitive comparison, so a path ending in ".zip" matches and one
        /// ending in ".ZIP" does not.
        /// </summary>
        public const string C_ZIPFILEEXTENSION = "zip";
        #endregion

        /// <summary>
        /// Status values returned by the save and load wrappers. OK is zero and every failure value
        /// is negative, so callers can test for success with a sign check.
        /// </summary>
        public enum enCommunicationErrors
        {
            OK = 0,
            USER_CANCEL = -1,
            FILE_NOT_FOUND_ERROR = -9,
            FILE_CREATION_ERROR = -10,
            FILE_READ_ERROR = -11,
            FILE_SAVE_ERROR = -12,
            FILE_INCOMPATIBLE_ERROR = -13,
            FILE_ACCESS_ERROR = -14,
            IMAGEFILE_NOTFOUND_ERROR = -150,
            IMAGEFILE_READ_ERROR = -151,
            IMAGEFILE_SAVE_ERROR = -152,
            IMAGEFILE_INCOMPATIBLE_ERROR = -153
        }

        #region "Saving and Loading ZIP Files with Encryption"
        /// <summary>
        /// Compresses strXMLData into one entry named strFileName, encrypted with sZippass, and
        /// returns the whole archive as bytes through output. A negative result from
        /// ZipToZipFileCompressAndCrypt or any exception becomes FILE_SAVE_ERROR.
        /// </summary>
        public static enCommunicationErrors SaveZipFileToMemory(string strXMLData, string strZipFileName, string strFileName, string sZippass, ref byte[] output)
        {
            MemoryStream msZipOutputData;
            enCommunicationErrors enFileCommStatus = enCommunicationErrors.OK;
            try
            {
                msZipOutputData = new MemoryStream();
                if (ZipToZipFileCompressAndCrypt(msZipOutputData, ref strXMLData, strFileName, sZippass) < 0)
                {
                    enFileCommStatus = enCommunicationErrors.FILE_SAVE_ERROR;
                }
                // output is assigned even when the compress step reported failure, so callers must
                // check the returned status before using the bytes. MemoryStream.ToArray still
                // returns the contents after the stream has been closed.
                output = msZipOutputData.ToArray();
                msZipOutputData.Close();
            }
            catch (Exception exc)
            {
                enFileCommStatus = enCommunicationErrors.FILE_SAVE_ERROR;
            }
            return enFileCommStatus;
        }

        /// <summary>
        /// Writes the same single-entry archive as SaveZipFileToMemory, but to the file
        /// strZipFileName, which File.Create overwrites if it already exists.
        /// </summary>
        public static enCommunicationErrors SaveZipFile(string strXMLData, string strZipFileName, string strFileName, string sZippass)
        {
            Stream msZipOutputData;
            enCommunicationErrors enFileCommStatus = enCommunicationErrors.OK;
            try
            {
                try
                {
                    msZipOutputData = File.Create(strZipFileName);
                }
                catch (Exception exc)
                {
                    // A failure to create the file (bad path, missing folder, no access) is
                    // reported as FILE_CREATION_ERROR, kept apart from FILE_SAVE_ERROR for
                    // failures while writing.
                    return enCommunicationErrors.FILE_CREATION_ERROR;
                }
                if (ZipToZipFileCompressAndCrypt(msZipOutputData, ref strXMLData, strFileName, sZippass) < 0)
                {
                    enFileCommStatus = enCommunicationErrors.FILE_SAVE_ERROR;
                }
                else if (!(File.Exists(strZipFileName)))
                {
                    // A compress step that reported success still counts as a save error if the
                    // archive cannot be found on disk afterwards.
                    enFileCommStatus = enCommunicationErrors.FILE_SAVE_ERROR;
                }
                msZipOutputData.Close();
            }
            catch (Exception exc)
            {
                enFileCommStatus = enCommunicationErrors.FILE_SAVE_ERROR;
            }
            return enFileCommStatus;
        }

        /// <summary>
        /// Reads a single-entry archive held in btData, checks that its first entry is named
        /// strFileName and returns the entry's text through strXMLDataReturnBuffer. A null btData
        /// makes the MemoryStream constructor throw, which is reported as FILE_READ_ERROR.
        /// </summary>
        public static enCommunicationErrors LoadZipFile(ref string strXMLDataReturnBuffer, byte[] btData, string strFileName, string sZippass)
        {
            MemoryStream fsZipInputStream;
            enCommunicationErrors enFileCommStatus = enCommunicationErrors.OK;
            try
            {
                try
                {
                    fsZipInputStream = new MemoryStream(btData);
                }
                catch (Exception exc)
                {
                    return enCommunicationErrors.FILE_READ_ERROR;
                }
                // The -1 (exception), -10 (short read) and -20 (name mismatch) results all
                // collapse into FILE_READ_ERROR. The caller's buffer keeps its previous value in
                // every one of these cases.
                if (UnzipFileDecompressAndDecrypt(fsZipInputStream, ref strXMLDataReturnBuffer, strFileName, sZippass) < 0)
                {
                    enFileCommStatus = enCommunicationErrors.FILE_READ_ERROR;
                }
                fsZipInputStream.Close();
            }
            catch (Exception exc)
            {
                enFileCommStatus = enCommunicationErrors.FILE_READ_ERROR;
            }
            return enFileCommStatus;
        }

        /// <summary>
        /// File-based twin of the byte-array overload, with the same result mapping. A null
        /// strZipFileName throws at StartsWith, before the try, so it escapes the method.
        /// </summary>
        public static enCommunicationErrors LoadZipFile(ref string strXMLDataReturnBuffer, string strZipFileName, string strFileName, string sZippass)
        {
            Stream fsZipInputStream;
            enCommunicationErrors enFileCommStatus = enCommunicationErrors.OK;
            // One leading and one trailing double quote are removed. For example, a path given as
            // "C:\data\cfg.zip", quote characters included, becomes C:\data\cfg.zip.
            if (strZipFileName.StartsWith("\""))
            {
                strZipFileName = strZipFileName.Remove(0, 1);
            }
            if (strZipFileName.EndsWith("\""))
            {
                strZipFileName = strZipFileName.Remove(strZipFileName.Length - 1, 1);
            }
            try
            {
                try
                {
                    fsZipInputStream = File.OpenRead(strZipFileName);
                }
                catch (Exception exc)
                {
                    // A missing or locked file is reported as FILE_READ_ERROR, not as
                    // FILE_NOT_FOUND_ERROR.
                    return enCommunicationErrors.FILE_READ_ERROR;
                }
                if (UnzipFileDecompressAndDecrypt(fsZipInputStream, ref strXMLDataReturnBuffer, strFileName, sZippass) < 0)
                {
                    enFileCommStatus = enCommunicationErrors.FILE_READ_ERROR;
                }
                fsZipInputStream.Close();
            }
            catch (Exception exc)
            {
                enFileCommStatus = enCommunicationErrors.FILE_READ_ERROR;
            }
            return enFileCommStatus;
        }

        /// <summary>
        /// Check whether a path points to a ZIPed file and then extract a specific inner file from it.
        /// </summary>
        /// <param name="strPath">ZIP file path. If the ZIP file contains several files, a dialog is display to choose which one to return. Updated anyway with the new path to the sinner file.</param>
        /// <param name="strInnerFileName">Inner file name extracted</param>
        /// <param name="strExtensions">Variable number of extensions to search for. If these are provided only options matching these extensions will be set available.</param>
        /// <returns></returns>
        public static enCommunicationErrors GetInnerFileFromZIPFile(ref string strPath, ref string strInnerFileName, string[] strExtensions)
        {
            enCommunicationErrors enFileCommStatus = enCommunicationErrors.OK;
            string strTempFile = strPath;
            // This value does not survive: CheckAndGetFileFromZIPFile first resets
            // strInnerFileName to an empty string and fills it only when an entry is chosen.
            strInnerFileName = Path.GetFileName(strPath);
            // On success strPath is replaced by the path of the extracted temporary copy, so
            // callers open that copy instead of the archive. For example, C:\in\cfg.zip holding
            // cfg.xml ends as the temp folder path followed by cfg.xml.
            if (CheckAndGetFileFromZIPFile(strPath, strExtensions, ref strInnerFileName))
            {
                if (ExtractInnerFileToTempFile(strPath, strInnerFileName, ref strTempFile))
                {
                    strPath = strTempFile;
                }
                else
                {
                    // When extraction fails, strPath still points at the archive and
                    // FILE_READ_ERROR is returned.
                    return enCommunicationErrors.FILE_READ_ERROR;
                }
            }
            else
            {
                // A false from the check covers non-ZIP paths, archives with no matching entry,
                // and a cancelled or empty selection alike. Only an empty strPath yields
                // USER_CANCEL; otherwise OK is returned with strPath untouched, so a plain non-ZIP
                // file passes straight through to the caller.
                if (strPath == "")
                {
                    return enCommunicationErrors.USER_CANCEL;
                }
                enFileCommStatus = enCommunicationErrors.OK;
            }
            return enFileCommStatus;
        }

        /// <summary>
        /// Check if the selected pathname addresses a ZIPed Logic Control file. If it does and there are various inner options, 
        /// it will then loop to allow the user to select which one to handle. 
        /// </summary>
        /// <param name="strContainerFilePath">ZIP File Path</param>
        /// <param name="strExtensions">Variable number of parameters to specify which kind of inner files to search for.</param>
        /// <param name="strInnerFileName">Name of the extracted file</param>
        /// <returns></returns>
        public static bool CheckAndGetFileFromZIPFile(string strContainerFilePath, string[] strExtensions, ref string strInnerFileName)
        {
            bool bRetVal = false;
            strInnerFileName = "";


            // Path.GetExtension gives ".zip", and dots are stripped from both sides before an
            // exact comparison. So "a.zip" passes, while "a.ZIP" and "a.zip.bak" do not.
            if (Path.GetExtension(strContainerFilePath).Replace(".", "") == C_ZIPFILEEXTENSION.Replace(".", ""))
            {
                //Control the display of the ChFile forms.
                List<string> files = new List<string>();
                int iInnerFilesCount = 0;
                // Each extension opens the archive twice, once to list and once to count. With
                // {"xml", ".xml"} both filters normalise to ".xml", so every XML entry is listed
                // and counted twice. An empty array leaves the count at zero, and a null array
                // throws out of this method.
                foreach (string strExtension in strExtensions)
                {
                    files.AddRange(GetEmbeddedFilesInZIP(strContainerFilePath, strExtension));
                    iInnerFilesCount += GetNumberOfEmbeddedFilesInZIP(strContainerFilePath, strExtension);
                }

                if (iInnerFilesCount == 0)
                {
                    bRetVal = false; //Empty ZIP file
                }
                else if (iInnerFilesCount == 1)
                {
                    //If there's only one file inside the ZIP, do not display the FileSelectionDialog.
                    if (files.Count >= 1)
                    {
                        // files is checked as well as the count because the list and the count
                        // come from separate passes over the archive.
                        strInnerFileName = files[0];
                        bRetVal = true;
                    }
                    else
                    {
                        bRetVal = false;
                    }
                }
                else if (iInnerFilesCount > 1)
                {
                    // Reached only with two or more candidates. FileSelectionDialog is given the
                    // container path and the collected entry names.
                    FileSelectionDialog dlg = new FileSelectionDialog("File Selection Dialog",
                        "Select file to open", strContainerFilePath,files,MessageBoxIcon.None, MessageBoxButtons.OKCancel, FileSelectionDialog.UserDefaultButtonEnum.Button1, 440, 340);

                    // Success needs both OK and a non-null SelectedFile. Anything else clears
                    // strInnerFileName and returns false.
                    if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK && dlg.SelectedFile != null)
                    {
                        try
                        {
                            strInnerFileName = dlg.SelectedFile;
                        }
                        catch (Exception exc)
                        {
                        }
                        bRetVal = true;
                    }
                    else
                    {
                        strInnerFileName = "";
                        bRetVal = false;
                    }
                }
                else
                {
                    bRetVal = false;
                }
            }
            else
            {
                bRetVal = false;
            }
            return bRetVal;
        }

        /// <summary>
        /// Writes strXMLData into oStream as the single entry strFileEntryName at compression level
        /// 9, encrypted with strPassword. The text is encoded with Encoding.Default, the same
        /// encoding UnzipFileDecompressAndDecrypt decodes with, so a round trip on one machine
        /// gives back the same string. Returns 0 on success and -1 on any exception.
        /// </summary>
        public static int ZipToZipFileCompressAndCrypt(Stream oStream, ref string strXMLData, string strFileEntryName, string strPassword)
        {
            try
            {
                ZipOutputStream oZipOutputStream = new ZipOutputStream(oStream);
                oZipOutputStream.SetLevel(9); // set compression level to maximum...

                // set password if any specified... 
                oZipOutputStream.Password = strPassword;
                oZipOutputStream.PutNextEntry(new ZipEntry(strFileEntryName));
                // add data and close the stream (all encoded bytes: a character can take more than one)...
                byte[] baXMLData = System.Text.Encoding.Default.GetBytes(strXMLData);
                oZipOutputStream.Write(baXMLData, 0, baXMLData.Length);
                // Finish completes the archive so the stream holds a complete ZIP before the
                // writer is closed.
                oZipOutputStream.Finish();
                oZipOutputStream.Close();
            }
            catch (Exception exc)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Reads only the first entry of oStream, decrypting with strPassword, and returns its text
        /// through strXMLData. Returns 0 on success, -10 when a single Read returns fewer bytes
        /// than the entry's recorded Size, and -20 when the entry name differs, case-sensitively,
        /// from strFileEntryName. Any exception gives -1, including an empty archive, where
        /// GetNextEntry returns null.
        /// </summary>
        public static int UnzipFileDecompressAndDecrypt(Stream oStream, ref string strXMLData, string strFileEntryName, string strPassword)
        {
            try
            {
                ZipStrings.CodePage = 850; //<< Set Just before creating the ZipInputStream object (or the ZipEntry object??). Otherwise, weird characters appear.

                // The same code page is passed to this reader directly through StringCodec.
                // ZipStrings.CodePage, set just above, is a static setting shared across the
                // process.
                ZipInputStream oZipInputStream = new ZipInputStream(oStream, ICSharpCode.SharpZipLib.Zip.StringCodec.FromCodePage(850));
                // set password if any specified... 
                oZipInputStream.Password = strPassword; 

                ZipEntry oZipEntry = oZipInputStream.GetNextEntry();
                // The buffer is sized from the entry header, and the whole entry must arrive in
                // one Read. A shorter read returns -10 before the name is even checked.
                byte[] baXMLData = new byte[(int)oZipEntry.Size];
                int iReadSize = oZipInputStream.Read(baXMLData, 0, (int)oZipEntry.Size);
                oZipInputStream.Close();
                if (iReadSize != baXMLData.Length)
                {
                    return -10;
                }
                else if (oZipEntry.Name != strFileEntryName)
                {
                    return -20;
                }
                // strXMLData is assigned only here, after both checks pass, so on any failure the
                // caller's string keeps its previous value.
                strXMLData = System.Text.Encoding.Default.GetString(baXMLData);
            }
            catch (Exception exc)
            {
                return -1;
            }
            return 0;
        }

        /// <summary>
        /// Get a list of files embedded in a ZIP file. Optionally a filter.
        /// </summary>
        /// <param name="strZIPFilePath">ZIP File Path</param>
        /// <param name="strExtension">Optional Filter</param>
        /// <returns></returns>
        public static System.Collections.Generic.List<string> GetEmbeddedFilesInZIP(string strZIPFilePath, string strExtension = "")
        {
            List<string> lstFiles = new List<string>();
            // The filter is normalised to start with a dot so it matches Path.GetExtension output;
            // for example, "xml" becomes ".xml". The non-short-circuit & still evaluates
            // StartsWith for an empty filter, and a null filter throws here, outside the try.
            if (strExtension != "" & strExtension.StartsWith(".") == false)
            {
                strExtension = "." + strExtension;
            }

            try
            {
                ZipFile oZipFile = new ZipFile(strZIPFilePath);
                System.Collections.IEnumerator enumeratorZipEntry = oZipFile.GetEnumerator();
                ZipEntry oZipEntry;

                while (enumeratorZipEntry.MoveNext())
                {
                    oZipEntry = (ZipEntry)enumeratorZipEntry.Current;
                    // Directory entries are ignored. The extension comparison is exact and
                    // case-sensitive, so with ".xml" an entry "a.XML" is left out. Names are
                    // returned as stored, folder part included, e.g. "sub/a.xml".
                    if (oZipEntry.IsFile == true)
                    {
                        if (strExtension != "")
                        {
                            if (Path.GetExtension(oZipEntry.Name) == strExtension)
                            {
                                lstFiles.Add(oZipEntry.Name);
                            }
                        }
                        else
                        {
                            lstFiles.Add(oZipEntry.Name);
                        }
                    }
                }

                // Any exception while opening or enumerating is swallowed and the names gathered
                // so far are returned. This is an empty list when the archive cannot be opened at
                // all.
                if (oZipFile != null)
                    oZipFile.Close();
            }
            catch (Exception e)
            {
            }

            return lstFiles;
        }

        /// <summary>
        /// Count the number of files embedded in a ZIP file. Optionally sets a filter.
        /// </summary>
        /// <param name="strZIPFilePath">ZIP File Path</param>
        /// <param name="strExtension">Optional filter</param>
        /// <returns></returns>
        public static int GetNumberOfEmbeddedFilesInZIP(string strZIPFilePath, string strExtension = "")
        {
            int lNumFiles = 0;

            // Same dot normalisation and filter rules as GetEmbeddedFilesInZIP, so on a readable
            // archive the two agree. An error here yields zero rather than a partial count.
            if (strExtension != "" & strExtension.StartsWith(".") == false)
            {
                strExtension = "." + strExtension;
            }

            try
            {
                ZipFile oZipFile = new ZipFile(strZIPFilePath);
                System.Collections.IEnumerator enumeratorZipEntry = oZipFile.GetEnumerator();
                ZipEntry oZipEntry;

                while (enumeratorZipEntry.MoveNext())
                {
                    oZipEntry = (ZipEntry)enumeratorZipEntry.Current;
                    if (oZipEntry.IsFile == true)
                    {
                        if (strExtension != "")
                        {
                            if (Path.GetExtension(oZipEntry.Name) == strExtension)
                            {
                                lNumFiles += 1;
                            }
                        }
                        else
                        {
                            lNumFiles += 1;
                        }
                    }
                }

                // Close the file if we opened is locally
                if (oZipFile != null)
                    oZipFile.Close();
            }
            catch (Exception e)
            {
                // If an error has occurred, return zero files in the ZIP file.
                lNumFiles = 0;
            }

            return lNumFiles;
        }

        /// <summary>
        /// Check if a specified file is in a specified ZIP file.
        /// </summary>
        /// <param name="strSourceZipFile">ZIP file path</param>
        /// <param name="strFileToExtract">File name</param>
        /// <remarks></remarks>
        public static bool IsFileInZipFile(string strSourceZipFile, string strFileToExtract)
        {
            bool bIsFileInZip = false;
            // The requested name loses leading and trailing backslashes and spaces and is
            // lower-cased, e.g. "\Data\Cfg.XML " becomes "data\cfg.xml". Entry names are trimmed
            // of forward slashes as well, but separators inside a name are kept, so a match needs
            // both names to use the same inner separator.
            strFileToExtract = strFileToExtract.Trim(@"\ ".ToCharArray()).ToLower();
            try
            {
                //loop through each file in the zip file
                ZipStrings.CodePage = 850; //<< Set Just before creating the ZipInputStream object (or the ZipEntry object??). Otherwise, weird characters appear.
                ZipInputStream oZipInputStream = new ZipInputStream(File.OpenRead(strSourceZipFile), ICSharpCode.SharpZipLib.Zip.StringCodec.FromCodePage(850));

                ZipEntry oZipEntry;
                string strThisFile;
                while (true)
                {
                    try
                    {
                        // A header that cannot be read ends the scan with false.
                        oZipEntry = oZipInputStream.GetNextEntry();
                    }
                    catch (Exception exc)
                    {
                        bIsFileInZip = false;
                        break;
                    }
                    // A null entry marks the end of the archive, reached without a match.
                    if (oZipEntry == null)
                    {
                        break;
                    }
                    strThisFile = oZipEntry.Name.Trim(@"\/ ".ToCharArray()).ToLower();
                    // skip directories
                    if (oZipEntry.IsDirectory)
                    {
                        continue;
                    }

                    //identify the name of this file and extract if
                    //needed.
                    if (strThisFile == strFileToExtract)
                    {
                        // The first matching file entry ends the scan.
                        bIsFileInZip = true;
                        break;
                    }
                }
                oZipInputStream.Close();
            }
            catch (Exception exc)
            {
                bIsFileInZip = false;
            }
            return bIsFileInZip;
        }

        // http://www.icsharpcode.net/TechNotes/SharpZipLib.html

        public struct SZipFileData
        {
            /// <summary>
            /// Name of the entry inside the archive. WriteZipFile may reduce it to the bare file
            /// name or expand it to a full path.
            /// </summary>
            public string FileName;
            /// <summary>
            /// Raw entry contents. WriteZipFile rejects null or empty arrays, whereas
            /// CreateZip(List&lt;SZipFileData&gt;) writes an empty entry for an empty array and
            /// returns false for a null one.
            /// </summary>
            public byte[] Data;
            /// <summary>
            /// Both constructors carry no access modifier and are therefore private, so code
            /// outside the struct fills the public fields instead.
            /// </summary>
            SZipFileData(string sFileName, byte[] btData)
            {
                FileName = sFileName;
                Data = btData;
            }

            /// <summary>
            /// Text variant: the string is stored as its Encoding.Default bytes, the same encoding
            /// the single-entry save and load methods use.
            /// </summary>
            SZipFileData(string sFileName, string sData)
            {
                FileName = sFileName;
                Data = Encoding.Default.GetBytes(sData);
            }
        }

        /// <summary>
        /// Builds an archive at sPath from existing disk files followed by in-memory buffers.
        /// Unlike the other writers it throws instead of returning a status: ArgumentException for
        /// invalid input before any file is created, and any I/O exception raised while reading or
        /// writing afterwards.
        /// </summary>
        public static void WriteZipFile(List<string> lstFilesToZip, List<SZipFileData> lstCreateNewFilesToZip, string sPath, int iCompression, string sPassword, bool bFullPath = false, bool bFullPathNewFiles = false)
        {
            // Compression must lie between 0 and 9 inclusive. CreateZip clamps out-of-range values
            // instead of throwing.
            if (iCompression < 0 | iCompression > 9)
            {
                throw new ArgumentException("Invalid compression rate.");
            }

            // Only the parent folder must already exist; File.Create below creates or overwrites
            // the archive itself.
            if (!Directory.Exists(new FileInfo(sPath).Directory.ToString()))
            {
                throw new ArgumentException("The Path does not exist.");
            }

            // At least one of the two lists must be non-empty. A null list throws
            // NullReferenceException here.
            if (lstFilesToZip.Count == 0 & lstCreateNewFilesToZip.Count == 0)
            {
                throw new ArgumentException("Provide some file to compress");
            }

            // All inputs are validated before the archive is created, so a missing input file
            // leaves nothing on disk at sPath.
            foreach (string sFileName in lstFilesToZip)
            {
                if (!File.Exists(sFileName))
                {
                    throw new ArgumentException(string.Format("The File{0} does not exist!", sFileName));
                }
            }

            foreach (SZipFileData structZipFileData in lstCreateNewFilesToZip)
            {
                // | binds tighter than ||, but the test still rejects any entry whose name is null
                // or empty or whose data is null or empty.
                if (structZipFileData.FileName == null || structZipFileData.FileName == string.Empty | (structZipFileData.Data == null || structZipFileData.Data.Length == 0))
                {
                    throw new ArgumentException("Invalid filename or data for new files");
                }
            }


            // http://www.icsharpcode.net/OpenSource/SharpZipLib/Help/writezip.html
            // http://www.icsharpcode.net/OpenSource/SharpZipLib/Download.aspx

            Crc32 crc = new Crc32();
            // One Crc32 instance serves both loops and is reset before every entry. The using
            // block disposes the writer even when a read or write throws; Finish and Close
            // complete the archive on the normal path.
            using (ZipOutputStream s = new ZipOutputStream((Stream)File.Create(sPath)))
            {
                s.SetLevel(iCompression);
                // A null or empty password leaves Password unset on the writer.
                if (sPassword != null && sPassword != string.Empty)
                {
                    s.Password = sPassword;
                }

                for (int i = 0; i <= lstFilesToZip.Count - 1; i++)
                {
                    ZipEntry entry;
                    if (bFullPath)
                    {
                        entry = new ZipEntry(Path.GetFullPath(lstFilesToZip[i]))
                        {
                            DateTime = DateTime.Now
                        };
                    }
                    else
                    {
                        entry = new ZipEntry(Path.GetFileName(lstFilesToZip[i]))
                        {
                            DateTime = DateTime.Now
                        };
                    }
                    // Each file is read whole into memory so that its Size and Crc can be set on
                    // the entry before PutNextEntry starts it in the archive.
                    using (FileStream fileStream = File.OpenRead(lstFilesToZip[i]))
                    {
                        byte[] bytes = new byte[fileStream.Length];

                        fileStream.Read(bytes, 0, bytes.Length);
                        entry.Size = fileStream.Length;
                        fileStream.Close();

                        crc.Reset();
                        crc.Update(bytes);
                        entry.Crc = crc.Value;

                        s.PutNextEntry(entry);
                        s.Write(bytes, 0, bytes.Length);
                    }
                }

                // New files come after the disk files. Size and Crc are again set before
                // PutNextEntry, and bFullPathNewFiles turns the stored name into an absolute path
                // resolved against the current directory.
                for (int i = 0; i <= lstCreateNewFilesToZip.Count - 1; i++)
                {
                    ZipEntry entry;
                    if (bFullPathNewFiles)
                    {
                        entry = new ZipEntry(Path.GetFullPath(lstCreateNewFilesToZip[i].FileName))
                        {
                            DateTime = DateTime.Now,
                            Size = lstCreateNewFilesToZip[i].Data.Length
                        };
                    }
                    else
                    {
                        entry = new ZipEntry(Path.GetFileName(lstCreateNewFilesToZip[i].FileName))
                        {
                            DateTime = DateTime.Now,
                            Size = lstCreateNewFilesToZip[i].Data.Length
                        };
                    }
                    crc.Reset();
                    crc.Update(lstCreateNewFilesToZip[i].Data);
                    entry.Crc = crc.Value;
                    s.PutNextEntry(entry);

                    s.Write(lstCreateNewFilesToZip[i].Data, 0, lstCreateNewFilesToZip[i].Data.Length);
                }
                s.Finish();
                s.Close();
            }
        }


        /// <summary>
        /// Create a ZIP file with the specified file names (and possibly path too)
        /// </summary>
        /// <param name="lstFiles"></param>
        /// <param name="strDestFilePath"></param>
        /// <param name="iCompression"></param>
        /// <returns></returns>

        public static bool CreateZip(List<SZipFileData> lstFiles, string strDestFilePath, int iCompression = 5)
        {
            bool bRes = true;

            // The destination folder is created when missing. File.Create then overwrites any
            // existing archive at strDestFilePath.
            string sDirOut = Path.GetDirectoryName(strDestFilePath);
            if (!Directory.Exists(sDirOut))
            {
                Directory.CreateDirectory(sDirOut);
            }

            try
            {
                ZipOutputStream newZipFile = new ZipOutputStream((Stream)File.Create(strDestFilePath));

                // Compression is clamped rather than rejected, e.g. -3 becomes 0 and 12 becomes 9.
                if (iCompression < 0)
                {
                    iCompression = 0;
                }
                if (iCompression > 9)
                {
                    iCompression = 9;
                }
                newZipFile.SetLevel(iCompression);

                try
                {
                    // No password or CRC is set here. If one entry fails, the rest are skipped,
                    // but the archive is still finished and closed, so it keeps the entries
                    // written before the failure and the method returns false.
                    foreach (var structZipFileData in lstFiles)
                    {
                        // FileName is used exactly as given, folder part included. The disk-file
                        // overload keeps only the file name instead.
                        ZipEntry newEntry = new ZipEntry(structZipFileData.FileName)
                        {
                            DateTime = DateTime.Now,
                            Size = structZipFileData.Data.Length
                        };

                        newZipFile.PutNextEntry(newEntry);
                        newZipFile.Write(structZipFileData.Data, 0, structZipFileData.Data.Length);
                    }
                }
                catch (Exception exc)
                {
                    bRes = false;
                }

                newZipFile.Finish();
                newZipFile.Close();
            }
            catch (Exception exc)
            {
                bRes = false;
            }
            return bRes;
        }

        /// <summary>
        /// Create a ZIP file from the specified files on disk (file names only, no path)
        /// </summary>
        /// <param name="lstFiles"></param>
        /// <param name="strDestFilePath"></param>
        /// <param name="iCompression"></param>
        /// <returns></returns>
        public static bool CreateZip(List<string> lstFiles, string strDestFilePath, int iCompression = 5)
        {
            bool bRes = true;

            // Folder creation, clamping and partial-failure handling work the same way as in the
            // buffer overload above.
            string sDirOut = Path.GetDirectoryName(strDestFilePath);
            if (!Directory.Exists(sDirOut))
            {
                Directory.CreateDirectory(sDirOut);
            }

            try
            {
                ZipOutputStream newZipFile = new ZipOutputStream((Stream)File.Create(strDestFilePath));

                if (iCompression < 0)
                {
                    iCompression = 0;
                }
                if (iCompression > 9)
                {
                    iCompression = 9;
                }
                newZipFile.SetLevel(iCompression);

                try
                {
                    foreach (string strFile in lstFiles)
                    {
                        // Only the bare file name is stored as the entry name. Each file is read
                        // whole into memory, and its length becomes the entry Size before
                        // PutNextEntry.
                        ZipEntry newEntry = new ZipEntry(Path.GetFileName(strFile))
                        {
                            DateTime = DateTime.Now
                        };

                        FileStream fileStream = File.OpenRead(strFile);
                        byte[] bytes = new byte[(int)fileStream.Length];
                        fileStream.Read(bytes, 0, bytes.Length);
                        newEntry.Size = fileStream.Length;
                        fileStream.Close();

                        newZipFile.PutNextEntry(newEntry);
                        newZipFile.Write(bytes, 0, bytes.Length);
                    }
                }
                catch (Exception exc)
                {
                    bRes = false;
                }

                newZipFile.Finish();
                newZipFile.Close();
            }
            catch (Exception exc)
            {
                bRes = false;
            }
            return bRes;
        }

        /// <summary>
        /// Extract an inner file of a ZIP file into the temporary folder.
        /// </summary>
        /// <param name="strZIPFilePath">Source ZIP File full path</param>
        /// <param name="strInnerFileName">Inner File Name (may contain path info)</param>
        /// <param name="strTempFile">Name of file extracted from ZIP</param>
        /// <remarks></remarks>
        public static bool ExtractInnerFileToTempFile(string strZIPFilePath, string strInnerFileName, ref string strTempFile)
        {
            bool bRetVal = false;

            try
            {
                
                //loop through each file in the zip file
                ZipFile oZipFile = new ZipFile(strZIPFilePath);
                ZipEntry oZipEntry;

                // FindEntry with ignoreCase true accepts the name in any letter case. A name
                // missing from the archive returns false and leaves strTempFile untouched.
                if (oZipFile.FindEntry(strInnerFileName, true) >= 0)
                {
                    oZipEntry = oZipFile.GetEntry(strInnerFileName);

                    // set the temporary file name/path
                    bool bStatus = false;
                    // The inner name is appended directly to the temp folder, so a name with
                    // folder parts such as "docs/cfg.xml" targets a subfolder, which
                    // ExtractThisFile creates. IsPathInsideFolder rejects names that resolve
                    // outside the temp folder, such as "../cfg.xml".
                    strTempFile = Path.GetTempPath() + strInnerFileName;
                    if (!IsPathInsideFolder(strTempFile, Path.GetTempPath()))
                    {
                        return false;
                    }
                    // bStatus becomes true only when an existing copy could not be deleted, and
                    // only then is a new name searched for.
                    if (File.Exists(strTempFile))
                    {
                        bStatus = !(clsFileSystem.DeleteFile(strTempFile));

                    }

                    if (bStatus)
                    {
                        // === Generate a random temporary file (0000 - 65535 should be enough) if the file exist to prevent colliding with other systems.
                        while (File.Exists(strTempFile))
                        {
                            // A four-hex-digit prefix is prepended: Next(65535) yields 0 to 65534,
                            // so 255 gives "FF", padded to "00FF", and cfg.xml becomes
                            // 00FFcfg.xml. The generator is reseeded from the current millisecond
                            // on every pass.
                            System.Random rndGenerator = new Random(DateTime.Now.Millisecond);
                            strTempFile = Path.GetTempPath() + rndGenerator.Next(65535).ToString("X").PadLeft(4, '0') + strInnerFileName;
                            if (!IsPathInsideFolder(strTempFile, Path.GetTempPath()))
                            {
                                return false;
                            }
                            // A candidate that already exists is deleted. The loop ends only once
                            // a name is found with no existing file.
                            if (File.Exists(strTempFile))
                            {
                                clsFileSystem.DeleteFile(strTempFile);
                            }
                        }
                    }
                    // Extract the file from the ZIP and save it to strTempFile.
                    bRetVal = ExtractThisFile(strZIPFilePath, strInnerFileName, strTempFile);
                }
                else
                {
                    bRetVal = false; //File name not in the ZIP file.
                }
            }
            catch (Exception exc)
            {
                bRetVal = false;
            }
            return bRetVal;
        }

        /// <summary>
        /// Resolves both paths and tests for a case-insensitive prefix match. The separator is
        /// appended to the folder first, so a sibling such as C:\Temp2\a.txt does not count as
        /// inside C:\Temp.
        /// </summary>
        private static bool IsPathInsideFolder(string strPath, string strFolder)
        {
            string strFullFolder = Path.GetFullPath(strFolder);
            if (!strFullFolder.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                strFullFolder += Path.DirectorySeparatorChar;
            }
            return Path.GetFullPath(strPath).StartsWith(strFullFolder, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Returns the contents of the first non-directory entry whose name matches
        /// strFileToExtract through btInnerFile. Names are compared lower-cased after trimming: the
        /// requested name loses backslashes and spaces at its ends, while entry names also lose
        /// forward slashes. When no entry matches, the result is false and btInnerFile becomes an
        /// empty array.
        /// </summary>
        public static bool ExtractThisFile(string strSourceZipFile, string strFileToExtract, ref byte[] btInnerFile)
        {
            bool bRetVal = false;
            strFileToExtract = strFileToExtract.Trim(@"\ ".ToCharArray()).ToLower();
            try
            {
                //loop through each file in the zip file
                ZipStrings.CodePage = 850; //<< Set Just before creating the ZipInputStream object (or the ZipEntry object??). Otherwise, weird characters appear.
                ZipInputStream oZipInputStream = new ZipInputStream(File.OpenRead(strSourceZipFile), StringCodec.FromCodePage(850));

                try
                {
                    ZipEntry oZipEntry;
                    string strThisFile;
                    // The copy stream is created before the scan, so btInnerFile is assigned
                    // whenever the scan ends without an exception.
                    MemoryStream oCopyStream = new MemoryStream();
                    while ((oZipEntry = oZipInputStream.GetNextEntry()) != null)
                    {
                        strThisFile = oZipEntry.Name;
                        strThisFile = strThisFile.Trim(@"\/ ".ToCharArray()).ToLower();
                        // skip directories
                        if (oZipEntry.IsDirectory)
                        {
                            continue;
                        }

                        //identify the name of this file and extract if
                        //needed.
                        if (strThisFile == strFileToExtract)
                        {
                            bRetVal = true;

                            // Data is copied in 2046-byte chunks until Read returns 0, which marks
                            // the end of the current entry.
                            int iSize = 2048;
                            byte[] btData = new byte[iSize - 2];

                            try
                            {
                                while (true)
                                {
                                    iSize = oZipInputStream.Read(btData, 0, btData.Length);
                                    if (iSize > 0)
                                    {
                                        oCopyStream.Write(btData, 0, iSize);
                                    }
                                    else
                                    {
                                        break;
                                    }
                                }
                            }
                            catch (Exception exc)
                            {
                                // A read failure inside the matching entry turns the result back
                                // to false.
                                bRetVal = false;
                            }
                            finally
                            {
                                if (oCopyStream != null)
                                {
                                    oCopyStream.Close();
                                }
                            }
                        }
                    }
                    // ToArray still works on a MemoryStream closed in the finally above, so the
                    // copied bytes are kept.
                    btInnerFile = oCopyStream.ToArray();
                }
                catch (Exception exc)
                {
                    bRetVal = false;
                }
                finally
                {
                    if (oZipInputStream != null)
                    {
                        oZipInputStream.Close();
                    }
                }
            }
            catch (Exception exc)
            {
                bRetVal = false;
            }

            return bRetVal;
        }

        /// <summary>
        /// Disk variant of the overload above: it streams the matching entry to strDestFileName,
        /// creating its folder and overwriting any existing file. When no entry matches, nothing is
        /// written and false is returned. After a match the scan still runs on to the end of the
        /// archive.
        /// </summary>
        public static bool ExtractThisFile(string strSourceZipFile, string strFileToExtract, string strDestFileName)
        {
            bool bRetVal = false;
            strFileToExtract = strFileToExtract.Trim(@"\ ".ToCharArray()).ToLower();
            try
            {
                //loop through each file in the zip file
                ZipStrings.CodePage = 850; //<< Set Just before creating the ZipInputStream object (or the ZipEntry object??). Otherwise, weird characters appear.
                ZipInputStream oZipInputStream = new ZipInputStream(File.OpenRead(strSourceZipFile), StringCodec.FromCodePage(850));

                try
                {
                    ZipEntry oZipEntry;
                    string strThisFile;
                    FileStream oCopyStream = null;
                    while ((oZipEntry = oZipInputStream.GetNextEntry()) != null)
                    {
                        strThisFile = oZipEntry.Name;
                        strThisFile = strThisFile.Trim(@"\/ ".ToCharArray()).ToLower();
                        // skip directories
                        if (oZipEntry.IsDirectory)
                        {
                            continue;
                        }

                        //identify the name of this file and extract if
                        //needed.
                        if (strThisFile == strFileToExtract)
                        {
                            bRetVal = true;

                            int iSize = 2048;
                            byte[] btData = new byte[iSize - 2];

                            try
                            {
                                // The destination's folder part is created first, e.g. the temp
                                // subfolder for an entry named "docs/cfg.xml", so File.Create has
                                // a folder to write into.
                                Directory.CreateDirectory(Path.GetDirectoryName(strDestFileName));
                                oCopyStream = File.Create(strDestFileName);
                                while (true)
                                {
                                    iSize = oZipInputStream.Read(btData, 0, btData.Length);
                                    if (iSize > 0)
                                    {
                                        oCopyStream.Write(btData, 0, iSize);
                                    }
                                    else
                                    {
                                        break;
                                    }
                                }
                            }
                            catch (Exception exc)
                            {
                                // A failure while creating or copying sets false, and the finally
                                // closes whatever part of the file was already written.
                                bRetVal = false;
                            }
                            finally
                            {
                                if (oCopyStream != null)
                                {
                                    oCopyStream.Close();
                                }
                            }
                        }
                    }
                }
                catch (Exception exc)
                {
                    bRetVal = false;
                }
                finally
                {
                    if (oZipInputStream != null)
                    {
                        oZipInputStream.Close();
                    }
                }
            }
            catch (Exception exc)
            {
                bRetVal = false;
            }

            return bRetVal;
        }
        #endregion
    }
}
