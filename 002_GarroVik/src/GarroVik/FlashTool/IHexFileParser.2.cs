using System;
using GarroVik.Communication.Base.DataTypes;
using System.ComponentModel;

namespace GarroVik.FlashTool
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface IHexFileParser
    {
        /// <summary>
        /// File and string overloads give the same result. The string form takes the hex content
        /// itself instead of a path.
        /// </summary>
        ECommunicationError readHexFile(String strPath);
        ECommunicationError readHexFile(String strPath, bool bIgnoreAppHeaderCheck);
        ECommunicationError readHexData(String strHexData);
        ECommunicationError readHexData(String strHexData, bool bIgnoreAppHeaderCheck);

        /// <summary>
        /// flash image representation
        /// </summary>
        FlashData.FlashDataAbstract FlashData
        {
            get;
            set;
        }

        /// <summary>
        /// Path to loaded HEX-file
        /// </summary>
        System.String FilePath
        {
            get;
            set;
        }


        /// <summary>
        /// Meta-information within HEX-file
        /// </summary>
        IAppInfoHeader AppInfoHeader
        { 
            get;
        }

        /// <summary>
        /// Returns device-class detected/supported by parser.
        /// Cannot return undefined value
        /// </summary>
        EDeviceClasses getSupportedDeviceClasses();

        /// <summary>
        /// Returns flash-image-type detected/supported by parser.
        /// Cannot return undefined value
        /// </summary>
        Parser.SolleDex.EFlashImageType getAvailableFlashImageTypes();
           

        /// <summary>
        /// new hides the inherited ToString, so a call through object does not reach this member.
        /// </summary>
        new String ToString();
    }
}
