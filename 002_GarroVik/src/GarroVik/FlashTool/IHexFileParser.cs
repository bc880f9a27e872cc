/*
 * Contract for a hex image loader. It reads a file path or a string of hex data, optionally
 * skipping the app header check, and exposes the resulting flash data, source path and app header.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.FlashData;
using GarroVik.FlashTool.Parser.SolleDex;
using System;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace GarroVik.FlashTool
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IHexFileParser
    {
        #region Parser

        ECommunicationError readHexFile(String strPath);


        ECommunicationError readHexFile(String strPath,  Boolean bIgnoreAppHeaderCheck);
        ECommunicationError readHexData(String strHexData);
        ECommunicationError readHexData(String strHexData, Boolean bIgnoreAppHeaderCheck);

        #endregion

        #region Properties

        FlashDataAbstract FlashData { get; set; }

        String FilePath { get; set; }
       
        
        /// <summary>
        /// Get-only, unlike FlashData and FilePath, so callers cannot replace the header directly.
        /// </summary>
        IAppInfoHeader AppInfoHeader { get; }
        #endregion

        #region displayFunctions
        /// <summary>
        /// These return one EDeviceClasses value and one EFlashImageType value rather than lists.
        /// </summary>
        EDeviceClasses getSupportedDeviceClasses();
        EFlashImageType getAvailableFlashImageTypes();
        String ToString();
        #endregion


    }
}
