/*
 * Parses the fourth header revision with the layout and code of AppInfoHeaderRev3 and reports Rev4
 * as its ID. Its parse always takes the MCU model as a big-endian byte pair and does not reject
 * UnknownEndian; in that case bBigEndian is false, so every other multi-byte field is read
 * little-endian.
 */
using System;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.FlashTool.AppHeader
{
    [EditorBrowsableAttribute(EditorBrowsableState.Always)]
    public class AppInfoHeaderRev4 : AppInfoHeaderRev3
    {
        #region public functions
        public AppInfoHeaderRev4(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oEndianess)
		{
        }

        public AppInfoHeaderRev4(ref FlashAppHeaderInfoParser oFlashAppHeaderInfoParser, ETargetPlatformType oTargetPlatform, EEndian oEndianess)
            : base(ref oFlashAppHeaderInfoParser, oTargetPlatform, oEndianess)
        {
		}
		#endregion public functions

		#region properties
		/// <summary>
		/// The AppHeader ID of the AppInfoHeaderAbstract derived Class
		/// </summary>
		public override EAPPINFO_ID AppInfoID
        {
            get
            {
                return EAPPINFO_ID.Rev4;
            }
        }
        #endregion properties

        #region public functions
        public override Boolean parseAppHeaderInfo()
        {
            Boolean bBigEndian = Endian == EEndian.BigEndian;

            return parseAppHeaderInfo(bBigEndian, true);
        }
        #endregion functions
    }


}
