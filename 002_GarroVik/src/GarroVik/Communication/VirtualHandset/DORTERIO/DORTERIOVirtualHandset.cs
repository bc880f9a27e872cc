using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.VirtualHandset.DataTypes;
using GarroVik.Communication.VirtualHandset.DORTERIO.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.VirtualHandset.DORTERIO
{
    /// <summary>
    /// Abstract base for the keystroke-protocol handset. Every command is a byte frame whose last
    /// byte is an XOR checksum over the bytes before it, and concrete subclasses supply the
    /// transport through SendHandsetCommand, Connect and Disconnect.
    /// </summary>
    public abstract class DORTERIOVirtualHandset : ILDPVirtualHandset
    {
        #region Methods
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel,
            Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // No port is attached to instance-level messages.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null,
                e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port,
            Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the text in a Lazy so the string-based overloads share one path. The caller
            // file, member and line are forwarded explicitly so they keep pointing at the original
            // caller rather than this wrapper.
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s), iDebugLevel, port,
                e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port,
            Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // The debug name and thread id are also deferred, so they are only built if the
            // message is actually emitted.
            Communication.ShowAndLogDebugMessage(
                new Lazy<string>(() => C_DEBUG_NAME),
                new Lazy<string>(() => Communication.GetThreadID()),
                s, iDebugLevel, port,
                e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// The hex dump is built only if the Lazy value is evaluated, and a null or empty array is
        /// logged as "null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length != 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null,
                null, filePath, memberName, callingLineNum);
        }
       
        #endregion

        #region Var Init
        public abstract int DisplayDigits { get; set; }
        public abstract bool ProtocolSerial { get; }

        /// <summary>
        /// Tag passed as the source name for every debug message from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "VIRTUALHS_DORTERIO";

        /// <summary>
        /// Upper bounds are exclusive. Every index check rejects values below 0 or at or above
        /// these limits.
        /// </summary>
        private int MAX_NUM_MOTOR_GROUPS = 10;
        private int MAX_NUM_MEMO_POSITIONS = 6;
        private int MAX_NUM_HEATING_CHANNEL = 5;
        private int MAX_NUM_MASSAGE_CHANNEL = 10;
        private int MAX_NUM_MASSAGE_INTENSITY = 240;
        private int MAX_NUM_MASSAGE_PROGRAM = 6;
        private int MAX_NUM_MASSAGE_PERIOD = 240;

        /// <summary>
        /// Rows are indexed by motor group 0 to 9, matching MAX_NUM_MOTOR_GROUPS. The third byte is
        /// the group number, and the checksum in each row is already final, so these rows are sent
        /// unchanged.
        /// </summary>
        protected byte[][] CMD_MoveUpMG = {
            new byte[]{ 0x94, 0x51, 0x00, 0x00, 0xC5},
            new byte[]{ 0x94, 0x51, 0x01, 0x00, 0xC4},
            new byte[]{ 0x94, 0x51, 0x02, 0x00, 0xC7},
            new byte[]{ 0x94, 0x51, 0x03, 0x00, 0xC6},
            new byte[]{ 0x94, 0x51, 0x04, 0x00, 0xC1},
            new byte[]{ 0x94, 0x51, 0x05, 0x00, 0xC0},
            new byte[]{ 0x94, 0x51, 0x06, 0x00, 0xC3},
            new byte[]{ 0x94, 0x51, 0x07, 0x00, 0xC2},
            new byte[]{ 0x94, 0x51, 0x08, 0x00, 0xCD},
            new byte[]{ 0x94, 0x51, 0x09, 0x00, 0xCC}
        };

        protected byte[][] CMD_MoveDownMG = {
            new byte[]{ 0x94, 0x52, 0x00, 0x00, 0xC6},
            new byte[]{ 0x94, 0x52, 0x01, 0x00, 0xC7},
            new byte[]{ 0x94, 0x52, 0x02, 0x00, 0xC4},
            new byte[]{ 0x94, 0x52, 0x03, 0x00, 0xC5},
            new byte[]{ 0x94, 0x52, 0x04, 0x00, 0xC2},
            new byte[]{ 0x94, 0x52, 0x05, 0x00, 0xC3},
            new byte[]{ 0x94, 0x52, 0x06, 0x00, 0xC0},
            new byte[]{ 0x94, 0x52, 0x07, 0x00, 0xC1},
            new byte[]{ 0x94, 0x52, 0x08, 0x00, 0xCE},
            new byte[]{ 0x94, 0x52, 0x09, 0x00, 0xCF}
        };

        protected byte[][] CMD_MoveMemoNum = {
            new byte[]{ 0x94, 0x55, 0x00, 0x00, 0xC1},
            new byte[]{ 0x94, 0x55, 0x01, 0x00, 0xC0},
            new byte[]{ 0x94, 0x55, 0x02, 0x00, 0xC3},
            new byte[]{ 0x94, 0x55, 0x03, 0x00, 0xC2},
            new byte[]{ 0x94, 0x55, 0x04, 0x00, 0xC5},
            new byte[]{ 0x94, 0x55, 0x05, 0x00, 0xC4},
            new byte[]{ 0x94, 0x55, 0x06, 0x00, 0xC7}
        };

        protected byte[][] CMD_MoveMemoNumDoubleClick = {
                new byte[]{ 0x94, 0x5C, 0x00, 0x00, 0xC8},
                new byte[]{ 0x94, 0x5C, 0x01, 0x00, 0xC9},
                new byte[]{ 0x94, 0x5C, 0x02, 0x00, 0xCA},
                new byte[]{ 0x94, 0x5C, 0x03, 0x00, 0xCB},
                new byte[]{ 0x94, 0x5C, 0x04, 0x00, 0xCC},
                new byte[]{ 0x94, 0x5C, 0x05, 0x00, 0xCD},
                new byte[]{ 0x94, 0x5C, 0x06, 0x00, 0xCE}
        };

        protected byte[][] CMD_MoveMemoNumAutomatic = {
                new byte[]{ 0x94, 0x5C, 0x00, 0x01, 0xC9},
                new byte[]{ 0x94, 0x5C, 0x01, 0x01, 0xC8},
                new byte[]{ 0x94, 0x5C, 0x02, 0x01, 0xCB},
                new byte[]{ 0x94, 0x5C, 0x03, 0x01, 0xCA},
                new byte[]{ 0x94, 0x5C, 0x04, 0x01, 0xCD},
                new byte[]{ 0x94, 0x5C, 0x05, 0x01, 0xCC},
                new byte[]{ 0x94, 0x5C, 0x06, 0x01, 0xCF}
        };

        protected byte[][] CMD_SaveMemoNum = {
            new byte[]{ 0x94, 0x5B, 0x00, 0x00, 0xCF},
            new byte[]{ 0x94, 0x5B, 0x01, 0x00, 0xCE},
            new byte[]{ 0x94, 0x5B, 0x02, 0x00, 0xCD},
            new byte[]{ 0x94, 0x5B, 0x03, 0x00, 0xCC},
            new byte[]{ 0x94, 0x5B, 0x04, 0x00, 0xCB},
            new byte[]{ 0x94, 0x5B, 0x05, 0x00, 0xCA}
        };

        /// <summary>
        /// Both position bytes are already filled in and the checksums are precomputed, so the
        /// UPWARDS branch of SendMoveToPositionAutomatic sends these rows as they are.
        /// </summary>
        protected byte[][] CMD_MoveToHeightAutomaticMax = {
            new byte[]{ 0x96, 0x5F, 0x00, 0x01, 0x7F, 0xFF, 0x48},
            new byte[]{ 0x96, 0x5F, 0x01, 0x01, 0x7F, 0xFF, 0x49},
            new byte[]{ 0x96, 0x5F, 0x02, 0x01, 0x7F, 0xFF, 0x4A},
            new byte[]{ 0x96, 0x5F, 0x03, 0x01, 0x7F, 0xFF, 0x4B},
            new byte[]{ 0x96, 0x5F, 0x04, 0x01, 0x7F, 0xFF, 0x4C},
            new byte[]{ 0x96, 0x5F, 0x05, 0x01, 0x7F, 0xFF, 0x4D},
            new byte[]{ 0x96, 0x5F, 0x06, 0x01, 0x7F, 0xFF, 0x4E},
            new byte[]{ 0x96, 0x5F, 0x07, 0x01, 0x7F, 0xFF, 0x4F},
            new byte[]{ 0x96, 0x5F, 0x08, 0x01, 0x7F, 0xFF, 0x40},
            new byte[]{ 0x96, 0x5F, 0x09, 0x01, 0x7F, 0xFF, 0x41}
        };

        /// <summary>
        /// These rows are sent unchanged for DOWNWARDS. SendMoveToPositionAutomatic(short, int)
        /// writes bytes 4 and 5 and the checksum into a copy of the row, so the DOWNWARDS
        /// command always carries the minimum position.
        /// </summary>
        protected byte[][] CMD_MoveToHeightAutomaticMin = {
            new byte[]{ 0x96, 0x5F, 0x00, 0x01, 0x80, 0x00, 0x48},
            new byte[]{ 0x96, 0x5F, 0x01, 0x01, 0x80, 0x00, 0x49},
            new byte[]{ 0x96, 0x5F, 0x02, 0x01, 0x80, 0x00, 0x4A},
            new byte[]{ 0x96, 0x5F, 0x03, 0x01, 0x80, 0x00, 0x4B},
            new byte[]{ 0x96, 0x5F, 0x04, 0x01, 0x80, 0x00, 0x4C},
            new byte[]{ 0x96, 0x5F, 0x05, 0x01, 0x80, 0x00, 0x4D},
            new byte[]{ 0x96, 0x5F, 0x06, 0x01, 0x80, 0x00, 0x4E},
            new byte[]{ 0x96, 0x5F, 0x07, 0x01, 0x80, 0x00, 0x4F},
            new byte[]{ 0x96, 0x5F, 0x08, 0x01, 0x80, 0x00, 0x40},
            new byte[]{ 0x96, 0x5F, 0x09, 0x01, 0x80, 0x00, 0x41}
        };

        /// <summary>
        /// SendMoveToPositionDoubleClick rewrites bytes 4 and 5 and the checksum of these rows in
        /// place.
        /// </summary>
        protected byte[][] CMD_MoveToHeightMin = {
            new byte[]{ 0x96, 0x5F, 0x00, 0x00, 0x80, 0x00, 0x49},
            new byte[]{ 0x96, 0x5F, 0x01, 0x00, 0x80, 0x00, 0x48},
            new byte[]{ 0x96, 0x5F, 0x02, 0x00, 0x80, 0x00, 0x4B},
            new byte[]{ 0x96, 0x5F, 0x03, 0x00, 0x80, 0x00, 0x4A},
            new byte[]{ 0x96, 0x5F, 0x04, 0x00, 0x80, 0x00, 0x4D},
            new byte[]{ 0x96, 0x5F, 0x05, 0x00, 0x80, 0x00, 0x4C},
            new byte[]{ 0x96, 0x5F, 0x06, 0x00, 0x80, 0x00, 0x4F},
            new byte[]{ 0x96, 0x5F, 0x07, 0x00, 0x80, 0x00, 0x4E},
            new byte[]{ 0x96, 0x5F, 0x08, 0x00, 0x80, 0x00, 0x41},
            new byte[]{ 0x96, 0x5F, 0x09, 0x00, 0x80, 0x00, 0x40}
        };

        /// <summary>
        /// The memo number, position and checksum are zero here. SendSetMemoPosition fills them in
        /// on the shared row before each send.
        /// </summary>
        protected byte[][] CMD_SetMemoPosition = {
            new byte[]{ 0x96, 0x5D, 0x00, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x01, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x02, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x03, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x04, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x05, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x06, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x07, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x08, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x96, 0x5D, 0x09, 0x00, 0x00, 0x00, 0x00}
        };

        /// <summary>
        /// The position bytes and checksum are zero here. SendMoveToPosition writes bytes 3 and 4,
        /// then the checksum in byte 5.
        /// </summary>
        protected byte[][] CMD_MoveToHeight = {
            new byte[]{ 0x95, 0x5E, 0x00, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x01, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x02, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x03, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x04, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x05, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x06, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x07, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x08, 0x00, 0x00, 0x00},
            new byte[]{ 0x95, 0x5E, 0x09, 0x00, 0x00, 0x00}
        };

        /// <summary>
        /// Byte 3, the set or delete flag, and the checksum are filled in per call by
        /// SendSetContainerShelfStop.
        /// </summary>
        protected byte[][] CMD_SetContainerShelfStop = {
                new byte[]{ 0x94, 0x41, 0x00, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x01, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x02, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x03, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x04, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x05, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x06, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x07, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x08, 0x00, 0x00},
                new byte[]{ 0x94, 0x41, 0x09, 0x00, 0x00}
            };

        /// <summary>
        /// Byte 3 holds the set or delete flag and bytes 4 and 5 hold the position, high byte
        /// first. The checksum is computed per call.
        /// </summary>
        protected byte[][] CMD_SendSetContainerShelfStopToPosition = {
                new byte[]{ 0x96, 0x42, 0x00, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x01, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x02, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x03, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x04, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x05, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x06, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x07, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x08, 0x00, 0x00, 0x00, 0x00},
                new byte[]{ 0x96, 0x42, 0x09, 0x00, 0x00, 0x00, 0x00}
            };

        protected byte[] CMD_ForceDisplayUpdate = { 0x92, 0x03, 0x91 };
        protected byte[] CMD_MultiButtons = { 0x94, 0x43, 0x00, 0x00, 0x00 };
        protected byte[] CMD_SKey = { 0x94, 0x43, 0x04, 0x00, 0xD3 };

        // In order to program @ Service Port, 8 second Select key press is mandatory
        protected byte[] CMD_SKeyLong = { 0x94, 0x43, 0x1C, 0x00, 0xCB }; 

        protected byte[] CMD_StopMovement = { 0x94, 0x43, 0x00, 0x00, 0xD7 };
        /// <summary>
        /// Byte 3 carries the heating level and is written, along with the checksum, on the shared
        /// row by SendHeatingChannelStart.
        /// </summary>
        protected byte[][] CMD_HeatingChannelStart = {
                new byte[]{ 0x94, 0x6A, 0x00, 0x00, 0x00},
                new byte[]{ 0x94, 0x6A, 0x01, 0x00, 0x00},
                new byte[]{ 0x94, 0x6A, 0x02, 0x00, 0x00},
                new byte[]{ 0x94, 0x6A, 0x03, 0x00, 0x00},
                new byte[]{ 0x94, 0x6A, 0x04, 0x00, 0x00}
            };

        protected byte[] CMD_HeatingAllOff = { 0x94, 0x66, 0x00, 0x00, 0xF2 };
        /// <summary>
        /// Byte 3 carries the intensity, which SendMassageIntensity limits to 0..239 before writing
        /// it and the checksum.
        /// </summary>
        protected byte[][] CMD_MassageIntensity = {
            new byte[]{ 0x94, 0x85, 0x00, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x01, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x02, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x03, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x04, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x05, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x06, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x07, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x08, 0x00, 0x00},
            new byte[]{ 0x94, 0x85, 0x09, 0x00, 0x00}
        };

        /// <summary>
        /// Byte 3 carries the period, which is limited to 0..239. There are six rows, matching
        /// MAX_NUM_MASSAGE_PROGRAM.
        /// </summary>
        protected byte[][] CMD_MassageProgramStartPeriod = {
            new byte[]{ 0x94, 0x8D, 0x00, 0x00, 0x00},
            new byte[]{ 0x94, 0x8D, 0x01, 0x00, 0x00},
            new byte[]{ 0x94, 0x8D, 0x02, 0x00, 0x00},
            new byte[]{ 0x94, 0x8D, 0x03, 0x00, 0x00},
            new byte[]{ 0x94, 0x8D, 0x04, 0x00, 0x00},
            new byte[]{ 0x94, 0x8D, 0x05, 0x00, 0x00},
        };

        // As Massage program reuses one of Massage intensities, for liberty - dedicated commands are required
        protected byte[][] CMD_MassageProgramStartPeriodLiberty = {
            new byte[]{ 0x94, 0x8C, 0x00, 0x00, 0x00},
            new byte[]{ 0x94, 0x8C, 0x01, 0x00, 0x00},
            new byte[]{ 0x94, 0x8C, 0x02, 0x00, 0x00},
            new byte[]{ 0x94, 0x8C, 0x03, 0x00, 0x00},
            new byte[]{ 0x94, 0x8C, 0x04, 0x00, 0x00},
            new byte[]{ 0x94, 0x8C, 0x05, 0x00, 0x00},
        };

        protected byte[] CMD_MassageAllOff = { 0x94, 0x86, 0x00, 0x00, 0x12 };
        protected byte[] CMD_MoveMotGrpCombUpCmd = { 0x94, 0x53, 0x00, 0x00, 0x00 };
        protected byte[] CMD_MoveMotGrpCombDownCmd = { 0x94, 0x54, 0x00, 0x00, 0x00 };
        protected byte[] CMD_S0Command = { 0x94, 0x08, 0x01, 0x00, 0x9D };
        protected byte[] CMD_ForceResetMovement = { 0x94, 0x08, 0x02, 0x00, 0x9E };
        protected byte[] CMD_LightOn = { 0x94, 0x95, 0x00, 0x0F, 0x0E };
        protected byte[] CMD_LightOff = { 0x94, 0x95, 0x00, 0x00, 0x01 };
        protected byte[] CMD_SendMoveToPositionSimplicityDoubleClick = { 0x96, 0x5F, 0x0F, 0x00, 0x00, 0x00, 0x00 };
        protected byte[] CMD_DirectMenuAccess = { 0x94, 0x28, 0x00, 0x00, 0x00 };
        protected byte[][] CMD_HeatingXOff = {
            new byte[]{ 0x94, 0x65, 0x00, 0x00, 0xF1},
            new byte[]{ 0x94, 0x65, 0x01, 0x00, 0xF0},
            new byte[]{ 0x94, 0x65, 0x02, 0x00, 0xF3},
            new byte[]{ 0x94, 0x65, 0x03, 0x00, 0xF2},
            new byte[]{ 0x94, 0x65, 0x04, 0x00, 0xF5}
        };

        protected byte[] CMD_AnyKey = { 0x94, 0xB0, 0x00, 0x00, 0x24 };
        protected byte[] CMD_MassageModeToggle = { 0x94, 0x8F, 0x00, 0x00, 0x00 };
        protected byte[] CMD_MassageIncrease = { 0x94, 0x81, 0x00, 0x00, 0x00 };
        protected byte[] CMD_MassageDecrease = { 0x94, 0x82, 0x00, 0x00, 0x00 };
        #endregion

        #region Method
        /// <summary>
        /// Calculate the checksum for given ByteStream
        /// </summary>
        /// <param name="aCommand"></param>
        private void CalcCheckSum(ref byte[] aCommand)
        {
            // Clear the checksum slot first, because the loop folds into that slot and would
            // otherwise start from a stale value.
            aCommand[aCommand.Length - 1] = 0;

            // Stops before the last byte so the checksum never includes itself.
            for (int i = 0; i < (aCommand.Length - 1); i++)
            {
                aCommand[aCommand.Length - 1] = (byte)(aCommand[aCommand.Length - 1] ^ aCommand[i]);
            }
        }
        #endregion

        /// <summary>
        /// Sends a move up command to the motor group
        /// </summary>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendMoveUpCmd(int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
                      
            return SendHandsetCommand(CMD_MoveUpMG[iMotorGroup]);
        }

        /// <summary>
        /// Sends a move down command to motor group
        /// </summary>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendMoveDownCmd(int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
                       
            return SendHandsetCommand(CMD_MoveDownMG[iMotorGroup]);
        }

        /// <summary>
        /// Sends a move up command to two or more motor grouop
        /// combined using the motor group bitmask 
        /// </summary>
        public SCommunicationError SendMoveMotGrpCombUpCmd(EMotorGroups enMotorGroups)
        {
            // A negative enum value is rejected. Any non-negative value is accepted and masked to
            // 16 bits.
            if (enMotorGroups < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else
            {
                // This is the field array itself rather than a copy, so the mask bytes and
                // checksum written below stay in the field until the next call overwrites them.
                byte[] CMD_MoveMotGrpCombUpCmdMod = this.CMD_MoveMotGrpCombUpCmd;

                // The high byte of the bitmask goes to byte 2 and the low byte to byte 3. For
                // example, a mask of 0x0103 gives byte 2 = 0x01 and byte 3 = 0x03. Bits above
                // 0xFFFF are dropped.
                Int32 iMoveMasked = (((Int32)enMotorGroups & 0xFF00) >> 8);

                CMD_MoveMotGrpCombUpCmdMod[2] = (byte)iMoveMasked;

                iMoveMasked = ((Int32)enMotorGroups & 0x00FF);

                CMD_MoveMotGrpCombUpCmdMod[3] = (byte)iMoveMasked;

                CalcCheckSum(ref CMD_MoveMotGrpCombUpCmdMod);

                return SendHandsetCommand(CMD_MoveMotGrpCombUpCmdMod);
            }
        }

        /// <summary>
        /// Sends a move down command to two or more motor grouop
        /// combined using the motor group bitmask 
        /// </summary>
        public SCommunicationError SendMoveMotGrpCombDownCmd(EMotorGroups enMotorGroups)
        {
            // A negative enum value is rejected. Any non-negative value is accepted and masked to
            // 16 bits.
            if (enMotorGroups < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else
            {
                // This is the shared field array, so it is rewritten on every call. The bitmask
                // split is the same as in SendMoveMotGrpCombUpCmd.
                byte[] CMD_MoveMotGrpCombDownCmdMod = this.CMD_MoveMotGrpCombDownCmd;

                Int32 iMoveMasked = (((Int32)enMotorGroups & 0xFF00) >> 8);

                CMD_MoveMotGrpCombDownCmdMod[2] = (byte)iMoveMasked;

                iMoveMasked = ((Int32)enMotorGroups & 0x00FF);

                CMD_MoveMotGrpCombDownCmdMod[3] = (byte)iMoveMasked;

                CalcCheckSum(ref CMD_MoveMotGrpCombDownCmdMod);

                return SendHandsetCommand(CMD_MoveMotGrpCombDownCmdMod);
            }
        } 

        /// <summary>
        /// Sends memo number for automatic or manual movement (depends on hz parameters)
        /// to the active motor group
        /// </summary>
        /// <param name="iMemoPos">0 = memo button 1, 1 = memo button 2...,5 = memo button 6</param>
        public SCommunicationError SendMoveToMemoPos(int iMemoPos = 0)
        {
            // Check input parameter
            if (iMemoPos < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMemoPos >= MAX_NUM_MEMO_POSITIONS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }           

            return SendHandsetCommand(CMD_MoveMemoNum[iMemoPos]);
        }

        /// <summary>
        /// Sends memo number for manual movement (depends on hz parameters)
        /// to the active motor group, unfortunately has to be called twice to 
        /// make sure the motors are running
        /// </summary>
        /// <param name="iMemoPos">0 = memo button 1, 1 = memo button 2...,5 = memo button 6</param>
        public SCommunicationError SendMoveToMemoPosDoubleClick(int iMemoPos = 0)
        {
            // Check input parameter
            if (iMemoPos < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMemoPos >= MAX_NUM_MEMO_POSITIONS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            
            return SendHandsetCommand(CMD_MoveMemoNumDoubleClick[iMemoPos]);
        }

        /// <summary>
        /// Sends memo number for automatic movement (depends on hz parameters)
        /// to the active motor group
        /// </summary>
        /// <param name="iMemoPos">0 = memo button 1, 1 = memo button 2...,5 = memo button 6</param>
        public SCommunicationError SendMoveToMemoPosAutomatic(int iMemoPos = 0)
        {
            // Check input parameter
            if (iMemoPos < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMemoPos >= MAX_NUM_MEMO_POSITIONS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
                        
            return SendHandsetCommand(CMD_MoveMemoNumAutomatic[iMemoPos]);
        }

        /// <summary>
        /// Sends move command (not implemented) to handset, 
        /// no movement will occur
        /// </summary>
        /// <param name="iPositionInPulses">Position index, using pulses values</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendMoveToPosition(short iPositionInPulses, int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] MoveToHeightMod = CMD_MoveToHeight[iMotorGroup];
            // Big-endian split of the signed position. For example, 1000 = 0x03E8 gives 0x03 and
            // 0xE8, and -1 gives 0xFF and 0xFF because the short is sign-extended before masking.
            MoveToHeightMod[3] = (byte)((iPositionInPulses & 0xFF00) >> 8);
            MoveToHeightMod[4] = (byte)(iPositionInPulses & 0xFF);
            CalcCheckSum(ref MoveToHeightMod);

            return SendHandsetCommand(MoveToHeightMod);
        }

        /// <summary>
        /// Sends move to position double click command to handset, sets the container shelf
        /// instantly
        /// 
        /// ATTENTION: 
        /// GUI shows no information about shelf stop command after the shelf was 
        /// successfull driven to min position. 
        /// 
        /// To timely check the shelf stop value a cmd_any_key must by send prior 
        /// to the movement and the gui information must be requested.
        /// </summary>
        /// <param name="iPositionInPulses">Position index, using pulses values</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendMoveToPositionDoubleClick(short iPositionInPulses, int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] aCmdMoveToPositionDoubleClickMod = CMD_MoveToHeightMin[iMotorGroup];
            aCmdMoveToPositionDoubleClickMod[4] = (byte)((iPositionInPulses & 0xFF00) >> 8);
            aCmdMoveToPositionDoubleClickMod[5] = (byte)(iPositionInPulses & 0xFF);
            CalcCheckSum(ref aCmdMoveToPositionDoubleClickMod);

            return SendHandsetCommand(aCmdMoveToPositionDoubleClickMod);
        }

        /// <summary>
        /// Sends move command (not implemented) to handset, and movement is set to automatic
        /// no movement will occur
        /// </summary>
        /// <param name="iPositionInPulses">Position index, using pulses values</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendMoveToPositionAutomatic(short iPositionInPulses, int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] CMD_MoveToHeightAutomaticMinMod = (byte[])CMD_MoveToHeightAutomaticMin[iMotorGroup].Clone();
            CMD_MoveToHeightAutomaticMinMod[4] = (byte)((iPositionInPulses & 0xFF00) >> 8);
            CMD_MoveToHeightAutomaticMinMod[5] = (byte)(iPositionInPulses & 0xFF);
            CalcCheckSum(ref CMD_MoveToHeightAutomaticMinMod);

            return SendHandsetCommand(CMD_MoveToHeightAutomaticMinMod);
        }

        /// <summary>
        /// Sends move command to handset, and movement is set to automatic
        /// </summary>
        /// <param name="oDirection">Upwards or downwards</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendMoveToPositionAutomatic(EMoveDirection oDirection, int iMotorGroup = 0)
        {
            // Starts as NO_ERROR, so a direction other than UPWARDS or DOWNWARDS returns success
            // without sending anything.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Send command            
            switch (oDirection)
            {
                // UPWARDS sends the precomputed row from CMD_MoveToHeightAutomaticMax as it
                // stands.
                case EMoveDirection.UPWARDS:
                    oError = SendHandsetCommand(CMD_MoveToHeightAutomaticMax[iMotorGroup]);
                    break;
                // DOWNWARDS sends the precomputed row from CMD_MoveToHeightAutomaticMin as it
                // stands.
                case EMoveDirection.DOWNWARDS:
                    oError = SendHandsetCommand(CMD_MoveToHeightAutomaticMin[iMotorGroup]);
                    break;
            }

            return oError;
        }

        /// <summary>
        /// Sends save memo command to active motor group with the memo number provided
        /// </summary>
        /// <param name="iMemoNumber">0 = memo button 1, 1 = memo button 2...,5 = memo button 6</param>
        public SCommunicationError SendSaveMemoCmd(int iMemoNumber = 0)
        {
            // Check input parameter
            if (iMemoNumber < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMemoNumber >= MAX_NUM_MEMO_POSITIONS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
                       
            return SendHandsetCommand(CMD_SaveMemoNum[iMemoNumber]);
        }

        /// <summary>
        /// Set memo number to a position 
        /// </summary>
        /// <param name="iPositionInPulses">Position value in pulses</param>
        /// <param name="iMemoNumber">0 = memo button 1, 1 = memo button 2...,5 = memo button 6</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendSetMemoPosition(short iPositionInPulses, int iMemoNumber, int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMemoNumber < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMemoNumber >= MAX_NUM_MEMO_POSITIONS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
          
            // Generate command and calculate XOR checksum
            byte[] CMD_SetMemoPositionMod = CMD_SetMemoPosition[iMotorGroup];
            CMD_SetMemoPositionMod[3] = (byte)iMemoNumber;
            CMD_SetMemoPositionMod[4] = (byte)((iPositionInPulses & 0xFF00) >> 8);
            CMD_SetMemoPositionMod[5] = (byte)(iPositionInPulses & 0xFF);
            CalcCheckSum(ref CMD_SetMemoPositionMod);
            
            return SendHandsetCommand(CMD_SetMemoPositionMod);
        }

        /// <summary>
        /// Sends the container shelf stop for active motor group
        /// to handset, P5.1 from Keystroke Protocol
        /// </summary>
        /// <param name="bSetContainerShelfStop">Setup (true) or delete (false)</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendSetContainerShelfStop(Boolean bSetContainerShelfStop = true, int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] CMD_SetContainerShelfStopMod = CMD_SetContainerShelfStop[iMotorGroup];
            // true writes 1 and false writes 0 into byte 3 before the checksum is recomputed.
            CMD_SetContainerShelfStopMod[3] = (byte)(bSetContainerShelfStop ? (byte)1 : 0);
            CalcCheckSum(ref CMD_SetContainerShelfStopMod);

            return SendHandsetCommand(CMD_SetContainerShelfStopMod);
        }

        /// <summary>
        /// Sets the container shelf stop for active motor group
        /// to position, p5.2 from Keystroke Protocol
        /// </summary>
        /// <param name="iPositionInPulses">Position value in pulses</param>
        /// <param name="bSetContainerShelfStop">Setup (true) or delete (false)</param>
        /// <param name="iMotorGroup">Motorgroup, 0 is default</param>
        public SCommunicationError SendSetContainerShelfStopToPosition(short iPositionInPulses, Boolean bSetContainerShelfStop = true, int iMotorGroup = 0)
        {
            // Check input parameter
            if (iMotorGroup < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMotorGroup >= MAX_NUM_MOTOR_GROUPS)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] CMD_SendSetContainerShelfStopToPositionMod = CMD_SendSetContainerShelfStopToPosition[iMotorGroup];
            // The flag goes in byte 3 and the position in bytes 4 and 5, high byte first, and all
            // three are rewritten on every call.
            CMD_SendSetContainerShelfStopToPositionMod[3] = (byte)(bSetContainerShelfStop ? (byte)1 : 0);
            CMD_SendSetContainerShelfStopToPositionMod[4] = (byte)((iPositionInPulses & 0xFF00) >> 8);
            CMD_SendSetContainerShelfStopToPositionMod[5] = (byte)(iPositionInPulses & 0xFF);
            CalcCheckSum(ref CMD_SendSetContainerShelfStopToPositionMod);

            return SendHandsetCommand(CMD_SendSetContainerShelfStopToPositionMod);
        }

        /// <summary>
        /// Sends the force update display command, to get all segments refreshed,
        /// especially needed when display segment configuration changes
        /// </summary>
        public SCommunicationError SendForceDisplayUpdate()
        {
            return SendHandsetCommand(CMD_ForceDisplayUpdate);
        }

        /// <summary>
        /// Sends multibuttons to the handset, generallay used to simulate
        /// the memos
        /// </summary>
        /// <param name="bSend">Two byte array with button place information</param>
        public SCommunicationError SendMultiButtons(byte[] bSend)
        {
            // Generate command and calculate XOR checksum
            byte[] CMD_MultiButtonsMod = this.CMD_MultiButtons;
            CMD_MultiButtonsMod[2] = bSend[1];
            CMD_MultiButtonsMod[3] = bSend[0];
            CalcCheckSum(ref CMD_MultiButtonsMod);

            return SendHandsetCommand(CMD_MultiButtonsMod);
        }

        public SCommunicationError SendSKey()
        {
            return SendHandsetCommand(CMD_SKey);
        }

        public SCommunicationError SendSKeyLong()
        {
            return SendHandsetCommand(CMD_SKeyLong);
        }

        /// <summary>
        /// Sends an movement stop command to the handset
        /// </summary>
        public SCommunicationError SendStopMovement()
        {
            return SendHandsetCommand(CMD_StopMovement);
        }

        /// <summary>
        /// Sends an shutdown command for the selected heating channel to the 
        /// handset
        /// </summary>
        /// <param name="iHeatingChannel">heating channel number, from 0 .. n</param>
        public SCommunicationError SendHeatingChannelOff(int iHeatingChannel)
        {
            // Check input parameter
            if (iHeatingChannel < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iHeatingChannel >= MAX_NUM_HEATING_CHANNEL)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }  
             
            return SendHandsetCommand(CMD_HeatingXOff[iHeatingChannel]);
        }

        /// <summary>
        /// Sends an start command for the selected heating channel to the 
        /// handset
        /// </summary>
        /// <param name="iHeatingChannel">heating channel number, from 0 .. n</param>
        /// <param name="bIntensity">heating level, from 0 .. n</param>
        public SCommunicationError SendHeatingChannelStart(int iHeatingChannel, byte bIntensity)
        {
            // Check input parameter
            if (iHeatingChannel < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iHeatingChannel >= MAX_NUM_HEATING_CHANNEL)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }     

            // Generate command and calculate XOR checksum
            byte[] CMD_HeatingChannelStartMod = CMD_HeatingChannelStart[iHeatingChannel];
            // Any byte value is passed through as the level, because only the channel is
            // range-checked.
            CMD_HeatingChannelStartMod[3] = bIntensity;
            CalcCheckSum(ref CMD_HeatingChannelStartMod);

            return SendHandsetCommand(CMD_HeatingChannelStartMod);
        }

        /// <summary>
        /// Sends an shutdown command for all available heating channels
        /// to the handset
        /// </summary>
        public SCommunicationError SendHeatAllOff()
        {
            return SendHandsetCommand(CMD_HeatingAllOff);
        }

        /// <summary>
        /// Sends the intensity for the selected massage channel to 
        /// the handset
        /// </summary>
        /// <param name="iMassageChannel">Massage channel number, from 0 .. n</param>
        /// <param name="bIntensity">Massage intensity, from 0 .. n</param>
        public SCommunicationError SendMassageIntensity(int iMassageChannel, byte bIntensity)
        {
            // Check input parameter
            if (iMassageChannel < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMassageChannel >= MAX_NUM_MASSAGE_CHANNEL)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (bIntensity >= MAX_NUM_MASSAGE_INTENSITY)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
                         
            // Generate command and calculate XOR checksum
            byte[] CMD_MassageIntensityMod = CMD_MassageIntensity[iMassageChannel];
            CMD_MassageIntensityMod[3] = bIntensity;
            CalcCheckSum(ref CMD_MassageIntensityMod);

            return SendHandsetCommand(CMD_MassageIntensityMod);
        }

        /// <summary>
        /// Sends an start command for the selected massage program to the 
        /// handset
        /// </summary>
        /// <param name="iMassageProgram">Massage program number, from 0 .. n</param>
        /// <param name="bPeriodDuration">Period duration in seconds</param>
        public SCommunicationError SendMassageProgramStartPeriod(int iMassageProgram, byte bPeriodDuration)
        {
            // Check input parameter
            if (iMassageProgram < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMassageProgram >= MAX_NUM_MASSAGE_PROGRAM)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (bPeriodDuration >= MAX_NUM_MASSAGE_PERIOD)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] CMD_MassageProgramStartPeriodMod = CMD_MassageProgramStartPeriod[iMassageProgram];
            CMD_MassageProgramStartPeriodMod[3] = bPeriodDuration;
          
            CalcCheckSum(ref CMD_MassageProgramStartPeriodMod);

            return SendHandsetCommand(CMD_MassageProgramStartPeriodMod);
        }

        /// <summary>
        /// Sends an start command for the selected massage channel to the 
        /// handset
        /// ATTENTION:
        /// For massage programs the PERIOD TIME range is 
        /// >122 <239 Seconds
        /// All other inputs will be ignored by handset
        /// </summary>
        /// <param name="iMassageProgram">Massage program number, from 0 .. n</param>
        /// <param name="bPeriodDuration">Period duration in seconds</param>
        public SCommunicationError SendMassageProgramStartPeriodLiberty(int iMassageProgram, byte bPeriodDuration)
        {
            // Check input parameter
            if (iMassageProgram < 0)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (iMassageProgram >= MAX_NUM_MASSAGE_PROGRAM)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }
            else if (bPeriodDuration > MAX_NUM_MASSAGE_PERIOD)
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // The row comes from the separate 0x8C table, not the 0x8D program table.
            byte[] CMD_MassageProgramStartPeriodLibertyMod = CMD_MassageProgramStartPeriodLiberty[iMassageProgram];
            CMD_MassageProgramStartPeriodLibertyMod[3] = bPeriodDuration;            
            CalcCheckSum(ref CMD_MassageProgramStartPeriodLibertyMod);

            return SendHandsetCommand(CMD_MassageProgramStartPeriodLibertyMod);
        }

        /// <summary>
        /// Sends an shutdown command for all available massage channels
        /// to the handset
        /// </summary>
        public SCommunicationError SendMassageAllOff()
        {
            return SendHandsetCommand(CMD_MassageAllOff);
        }

        /// <summary>
        /// Sends an toggle command for all available massage channels
        /// to the handset, de tested only, generally not used as only
        /// stops the running massage program
        /// </summary>
        public SCommunicationError SendMassageModeToggle()
        {
            // The template has a zero checksum byte, so the checksum must be computed before
            // sending, and it is written back into the field.
            byte[] CMD_MassageModeToggleMod = this.CMD_MassageModeToggle;
            CalcCheckSum(ref CMD_MassageModeToggleMod);

            return SendHandsetCommand(CMD_MassageModeToggleMod);
        }

        /// <summary>
        /// Sends an greater command for the running massage program
        /// to the handset
        /// </summary>
        public SCommunicationError SendMassageIncrease()
        {
            // The checksum is computed into the shared field before each send because the template
            // holds 0x00 in that slot.
            byte[] CMD_MassageIncreaseMod = this.CMD_MassageIncrease;
            CalcCheckSum(ref CMD_MassageIncreaseMod);

            return SendHandsetCommand(CMD_MassageIncreaseMod);
        }

        /// <summary>
        /// Sends an lower command for the running massage program
        /// to the handset
        /// </summary>
        public SCommunicationError SendMassageDecrease()
        {
            // The checksum is computed into the shared field before each send because the template
            // holds 0x00 in that slot.
            byte[] CMD_MassageDecreaseMod = this.CMD_MassageDecrease;
            CalcCheckSum(ref CMD_MassageDecreaseMod);

            return SendHandsetCommand(CMD_MassageDecreaseMod);
        }

        /// <summary>
        /// Sends an s0 command to the handset
        /// which stops movemnt of all MGs.
        /// </summary>
		public SCommunicationError SendS0Command()
        {           
            return SendHandsetCommand(CMD_S0Command);
        }

         /// <summary>
        /// Sends an force reset movement command to the handset
        /// which stops movemnt of all MGs.
        /// </summary>
		public SCommunicationError SendForceResetMovement()
        {            
            return SendHandsetCommand(CMD_ForceResetMovement);
        }

        /// <summary>
        /// Sends an light on command to the handset
        /// </summary>
        public SCommunicationError SendLightOn()
        {            
            return SendHandsetCommand(CMD_LightOn);
        }

        /// <summary>
        /// Sends an light off command to the handset
        /// </summary>
        public SCommunicationError SendLightOff()
        {            
            return SendHandsetCommand(CMD_LightOff);
        }

        /// <summary>
        /// Sends an memo double click command for Simplicity handsets
        /// </summary>
        /// <param name="sMoveToHead">Head motor position, 0 .. 255</param>
        /// <param name="sMoveToLeg">Leg motor position, 0 .. 255</param>
        public SCommunicationError SendMoveToPositionSimplicityDoubleClick(short sMoveToHead, short sMoveToLeg)
        {
            // Check input parameter
            if ((sMoveToHead < 0) || (sMoveToHead > 255)
                || (sMoveToLeg < 0) || (sMoveToLeg > 255))
            {
                return new SCommunicationError(ECommunicationError.IOCTL_WRONG_PARAMETER);
            }

            // Generate command and calculate XOR checksum
            byte[] CMD_SendMemoNumDoubleClickWithParaMod = this.CMD_SendMoveToPositionSimplicityDoubleClick;
            CMD_SendMemoNumDoubleClickWithParaMod[4] = (byte)(sMoveToHead & 0xFF);
            CMD_SendMemoNumDoubleClickWithParaMod[5] = (byte)(sMoveToLeg & 0xFF);
            CalcCheckSum(ref CMD_SendMemoNumDoubleClickWithParaMod);

            return SendHandsetCommand(CMD_SendMemoNumDoubleClickWithParaMod);
        }

        /// <summary>
        /// Sends an direct menu access command to the handset, you have to send the one
        /// ICC after you have sent this menu access command, after the handset
        /// change its menu, NOT WORKING ATM!!
        /// </summary>
        /// <param name="bMenuLevel">Level of the target menu, use cDirect_Menu_ macro from clsCommon </param>
        /// <param name="bMenuItem">Item of target menu, use cDirect_Menu_ macro from clsComon</param>
        /// <returns></returns>
        public SCommunicationError SendDirectMenuAcces(byte bMenuLevel, byte bMenuItem)
        {
            // Level and item are written unchecked into bytes 2 and 3 of the shared field,
            // followed by the checksum.
            byte[] CMD_DirectMenuAccessMod = this.CMD_DirectMenuAccess;
            CMD_DirectMenuAccessMod[2] = bMenuLevel;
            CMD_DirectMenuAccessMod[3] = bMenuItem;
            CalcCheckSum(ref CMD_DirectMenuAccessMod);

            return SendHandsetCommand(CMD_DirectMenuAccessMod);
        }

        /// <summary>
        /// Sends an any key command to the handset
        /// </summary>
        public SCommunicationError SendAnyKey()
        {
            return SendHandsetCommand(CMD_AnyKey);
        }

        #region Convenience Methods
        /// <summary>
        /// Motor group 1 maps to button bit 0x02, and every other value maps to 0x01. The button
        /// byte lands in byte 2 of the frame through the swap in SendMultiButtons.
        /// </summary>
        public SCommunicationError SendMBUp(int iMotGrp) => SendMultiButtons(new byte[] { 0x00, (byte)(iMotGrp == 1 ? 0x02 : 0x01) });
        /// <summary>
        /// Motor group 1 maps to button bit 0x08, and every other value maps to 0x04.
        /// </summary>
        public SCommunicationError SendMBDown(int iMotGrp) => SendMultiButtons(new byte[] { 0x00, (byte)(iMotGrp == 1 ? 0x08 : 0x04) });
        /// <summary>
        /// Memo button bits start at 0x10, so iMemPos 0 gives 0x10 and 3 gives 0x80. Values of 4 or
        /// more shift past bit 7 and become 0 after the byte cast.
        /// </summary>
        public SCommunicationError SendMBMemPos(int iMemPos) => SendMultiButtons(new byte[] { 0x00, (byte)(16 << iMemPos) });
        #endregion

        public abstract SCommunicationError Connect(string ComPort);
        public abstract SCommunicationError Disconnect();
        /// <summary>
        /// Receives the complete frame with the checksum already in its last byte. For the shared
        /// field arrays the same instance is passed on every call.
        /// </summary>
        public abstract SCommunicationError SendHandsetCommand(byte[] aDataToSend);
    }
}
