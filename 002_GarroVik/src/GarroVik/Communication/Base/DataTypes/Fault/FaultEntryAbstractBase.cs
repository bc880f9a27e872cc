using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes.Fault
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class FaultEntryAbstractBase
    {

        #region static content

        /// <summary>
        /// @brief
        /// separates the fault entry into three elements
        /// </summary>
        public enum EFaultEntryElementType
        {
            /// <summary>
            /// the five element byte-array-header of length = intFaultBaseElementLength (diagnosis-standard)
            /// </summary>
            DiagBaseElement = 0,
            /// <summary>
            /// the fault specific element of the rest of the received byte-array (diagnosis-standard)
            /// </summary>
            DiagDetailElement = 1,
            /// <summary>
            /// the fault entry contains no diagnosis-standard -- no format defined
            /// </summary>
            NonDiagElement = 2,

            // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
            BASE_ELEMENT = 28672,
            FAULT_ENTRY_DETAIL = 28673,
            FAULT_ENTRY_TEXT = 28674,
            MeasurementValue = 28675,
            Status = 28676,
        }




        #endregion

        #region data variables

        /// <summary>
        /// pattern parsing the first five bytes, independed of the specific fault entry
        /// </summary>
        protected Dictionary<int, string> dicFaultBaseElementPattern;
        /// <summary>
        /// Keyed by major version. Holds the display pattern of the system-time field.
        /// </summary>
        protected Dictionary<int, string> dictFaultBaseElementPatternSystemTime;
        /// <summary>
        /// Keyed by major version. Item1 is the start index in the entry and Item2 is the byte
        /// count, which must be at most 4 to be read by getSystemTime.
        /// </summary>
        protected Dictionary<int, Tuple<int, int>> dictFaultBaseElementSystemTime;
        /// <summary>
        /// Keyed by major version. Holds the header length used by getDataElementLength.
        /// </summary>
        protected Dictionary<int, int> dicFaultBaseElementLength;

        protected Dictionary<int, Dictionary<System.Enum /*EFaultEntryKeys*/, int /*start index in byte-array*/>> dicFaultDetailElement;

        protected Dictionary<System.Enum /*EFaultEntryKeys*/, System.Enum /*EFaultEntryGroupNumbers*/> dicFaultNumberGroupNumber;

        /// <summary>
        /// differs to the diagram, because (byte 11 and 12 instead of 11 and 21), 
        /// because we use 1..n instead of 0..(n-1)
        /// </summary>
        protected Dictionary<int,object> dicFaultSnapshotPattern;

        /// <summary>
        /// non diagnosis-standard pattern, e.g. char-arrays
        /// key == length of fault entry
        /// </summary>
        protected Dictionary<int, string> dicFaultNonDiagElementPattern;

        #region create fction

        /// <summary>
        /// assigns every "EFaultEntryKeys" to a specific "EFaultEntryGroupNumbers"
        /// </summary>
        protected abstract void createFaultEntryGroupAssignment();
        /// <summary>
        /// assigns the size of the diag-header (base element) for every fault entry version
        /// </summary>
        protected abstract void createBaseElementSize();

        protected abstract void createDetailElementSnapshotAssignment();


        protected abstract void createBaseElementPattern();
        protected abstract void createSnapshotPattern();
        #endregion

        #endregion


        #region abstract content

        /// <summary>
        /// Fault element-header need to be set by every AEs
        /// </summary>
        abstract public List<System.Enum> FaultElementHeader { get; }

        public abstract string getDisplayText(Version oVersion, int intFaultNumber);

        protected abstract string getDiagElementPattern(Version oVersion, int intFaultNumber, int intFaultEntryLength, out bool bFaultEntryDefined, out int iSnapshotNumber, out Func<byte[], string> dFullReplaceDelegate);

        /// <summary>
        /// Gets an enum with element keys (names), the corresponding units, and a function to parse a fault entry.
        /// the actual measured fault value will be the input to the etc! Tuple and the result of CSVinput some specific values will named and some of them with their unit!
        /// </summary>
        /// <param name="oFEET">One of the @see EFaultEntryElementType whereof three kinds are known: DiagBaseElement, DiagDetailElement or NonDiagElement.
        ///                     Only from DiagDetailElement & version a proper element description/pattern will be returned.
        /// </param>
        /// <param name="oVersion">The fault entry version, as (already) returned in the binary fault entry.</param>
        /// <param name="intFaultNumber">The Fault number.</param>
        /// <param name="bCSVPatternSupported">true if an enum exists with elements and a function to parse a fault entry;
        ///                                    false if no pattern exists for the fault entry. Thus the method should not call GetDataElementPattern() again with other arguments.
        ///                                    If fault entry is still supported, but just not CSV-parse-able, bCSVPatternSupported remains true!
        /// </param>
        /// <param name="bFaultEntryDefined">true if for the version a (CSV-)parse-able pattern exists; false if the version is not known, in this case the return value will be null.
        ///                                  If the pattern for the version is empty, bFaultEntryDefined is set true
        /// </param>
        /// <returns>the element pattern to parse a fault entry.
        /// </returns>
        public abstract Tuple<Dictionary<Enum, String>, Func<Byte[], Dictionary<Enum, String>>> getCSVDataElementPattern(EFaultEntryElementType oFEET,
                                                                                                                                 Version oVersion,
                                                                                                                                 int intFaultNumber,
                                                                                                                                 out bool bCSVPatternSupported,
                                                                                                                                 out bool bFaultEntryDefined);


        public Dictionary<Enum, string> FaultElementUnit
        {
            get
            {
                return dicFaultElementUnit;
            }
        
            set
            {
                dicFaultElementUnit = value;
            }
        }
        #endregion 

        #region variables
        /// <summary>
        /// Map between fault unit and value
        /// Could be used by changing the unit (e.g. from degreeC to K), and in CSV.
        /// </summary>
        private Dictionary<Enum, String> dicFaultElementUnit = new Dictionary<Enum, String>();

        /// <summary>
        /// The result of getCSVDataElementPattern() with all values from 1,...,99.
        /// </summary>
        protected Dictionary<int, Tuple<Dictionary<Enum, String>, Func<Byte[], Dictionary<Enum, String>>>> FaultElementPatternBase { get; set; } = new Dictionary<int, Tuple<Dictionary<Enum, String>, Func<Byte[], Dictionary<Enum, String>>>> ();

        /// <summary>
        /// The result of getCSVDataElementPattern() with all values from 0x100,...,0x7ff.
        /// </summary>
        protected Dictionary<int, Tuple<Dictionary<Enum, String>, Func<Byte[], Dictionary<Enum, String>>>> FaultElementPatternDetail { get; set; } = new Dictionary<int, Tuple<Dictionary<Enum, String>, Func<Byte[], Dictionary<Enum, String>>>>();
        #endregion

        #region contructor
        /// <summary>
        /// Calls the abstract create methods from the base constructor. They run before the derived
        /// class's constructor body and field initialisers, so overrides must not depend on
        /// derived-class state.
        /// </summary>
        public FaultEntryAbstractBase()
        {
            init();
        }
        /// <summary>
        /// Order matters only as far as the overrides read each other's tables.
        /// createNonDiagElementPattern is not abstract and always runs last, replacing the non-diag
        /// table with a new one.
        /// </summary>
        private void init()
        {
            // create assignment for every key to a group number
            createFaultEntryGroupAssignment();
            createBaseElementSize();
            createDetailElementSnapshotAssignment();
            createBaseElementPattern();
            createSnapshotPattern();
            createNonDiagElementPattern();
        }
        /// <summary>
        /// The keys 14 and 17 are the values looked up by intFaultEntryLength in
        /// getDataElementPattern. The key 0 holds the fallback text used for unknown formats.
        /// </summary>
        protected void createNonDiagElementPattern()
        {
            dicFaultNonDiagElementPattern = new Dictionary<int,string>();
            //--- non diagnosis-standard pattern
            {
                //--- fault entry length: 28
                // AEs tested: KxHI
                String sPattern = "system-time= {1+3}[[Int(??/86400) & \" days \" & Text(Int(Mod(??;86400)/3600);\"00\") & \":\" & Text(Int(Mod(Mod(??;86400);3600)/60);\"00\") & \":\" & Text(Mod(Mod(Mod(??;86400);3600);60);\"00\")]]" + Environment.NewLine
                                + "MOSFET temp= {5} °C" + Environment.NewLine
                                + "rectifier temp= {6} °C" + Environment.NewLine
                                + "current motor 1=  {7+1}[[*2^(-10)]] [A]" + Environment.NewLine
                                + "current motor 2=  {9+1}[[*2^(-10)]] [A]" + Environment.NewLine
                                + "current motor 3=  {11+1}[[*2^(-10)]] [A]" + Environment.NewLine
                                + "power-voltage= {13+0}[[*2^(-2)]] V (DC)";
                // In {a+b}, a is the start byte and b is the number of extra bytes. The text in
                // [[...]] is a spreadsheet-style formula in which ?? stands for the raw value.
                // 2^(-10) scales the current to amperes, and the system time is split into days
                // and hh:mm:ss.
                dicFaultNonDiagElementPattern.Add(14, sPattern);
            }
            {
                //--- fault entry length: 34
                // AEs KxXI
                String sPattern = "system-time= {1+3}[[Int(??/86400) & \" days \" & Text(Int(Mod(??;86400)/3600);\"00\") & \":\" & Text(Int(Mod(Mod(??;86400);3600)/60);\"00\") & \":\" & Text(Mod(Mod(Mod(??;86400);3600);60);\"00\")]]" + Environment.NewLine
                                + "MOSFET temp= {5} °C" + Environment.NewLine
                                + "rectifier temp= {6} °C" + Environment.NewLine
                                + "current motor 1=  {7+0}[[*2^(-2)]] [A]" + Environment.NewLine
                                + "current motor 2=  {8+0}[[*2^(-2)]] [A]" + Environment.NewLine
                                + "current motor 3=  {9+0}[[*2^(-2)]] [A]" + Environment.NewLine
                                + "motor 1: direction= {11+0}[[If(Int(??/128)=1;\"UP\";\"DOWN\")]], position= {10+1}[[If(??>(16384-1);abs(32768-??);??)]]" + Environment.NewLine
                                + "motor 2: direction= {13+0}[[If(Int(??/128)=1;\"UP\";\"DOWN\")]], position= {12+1}[[If(??>(16384-1);abs(32768-??);??)]]" + Environment.NewLine
                                + "motor 3: direction= {15+0}[[If(Int(??/128)=1;\"UP\";\"DOWN\")]], position= {14+1}[[If(??>(16384-1);abs(32768-??);??)]]" + Environment.NewLine
                                + "power-voltage= {16+0}[[*2^(-2)]] V (DC)";
                // The positions use two bytes; any value at or above 16384 is shown as abs(32768 -
                // value). Bit 7 of the direction byte selects UP (value/128 = 1) or DOWN.
                dicFaultNonDiagElementPattern.Add(17, sPattern);
            }
            {
                String sPattern = "Unknown fault entry format or no data available:";
                // Add throws on a duplicate key, so each length may appear only once.
                dicFaultNonDiagElementPattern.Add(0, sPattern);//unknown fault entry
            }
        }

        #endregion

        #region public contents
        #region getter

        /// <summary>
        /// The getters ending in HT return a new empty dictionary, never null, when the table was
        /// not created. The dictionary returned is the live table, not a copy.
        /// </summary>
        internal Dictionary<int, String> getDataBaseElementHT()
        {
            if(dicFaultBaseElementPattern != null)
            {
                return dicFaultBaseElementPattern;
            }
            else
            {
                return new Dictionary<int, string>();
            }
        }

        internal Dictionary<int, String> getBaseElementSystemTimeHT()
        {
            if(dictFaultBaseElementPatternSystemTime != null)
            {
                return dictFaultBaseElementPatternSystemTime;
            }
            else
            {
                return new Dictionary<int, string>();
            }
        }

        internal Dictionary<int, Dictionary<System.Enum, int>> getDetailElementHT()
        {
            if (dicFaultDetailElement != null)
            {
                return dicFaultDetailElement;
            }
            else
            {
                return new Dictionary<int, Dictionary<System.Enum, int>>();
            }
        }
        internal Dictionary<int, String> getNonDiagElementHT()
        {
            if(dicFaultNonDiagElementPattern != null)
            {
                return dicFaultNonDiagElementPattern;
            }
            else
            {
                return new Dictionary<int, string>();
            }
        }

        /// <summary>
        /// @brief
        /// Gives back the element length of specific element type
        /// </summary>
        /// <param name="oFEET">one of the supported EFaultEntryElementType</param>
        /// <param name="oVersion">fault entry version</param>
        /// <param name="intFaultEntryLength">length of fault entry</param>
        /// <returns>element length</returns>
        public int getDataElementLength(EFaultEntryElementType oFEET, Version oVersion, int intFaultEntryLength)
        {
            int iResult = 0;

            switch (oFEET)
            {
                case EFaultEntryElementType.DiagBaseElement:
                {
                    // The lookup uses only the Major part of the version, so all minor versions
                    // share one layout. A Version that is null throws here, because nothing
                    // catches it in this method.
                    if(dicFaultBaseElementLength.ContainsKey(oVersion.Major))
                    {
                        // Versions major-number also fits for the detail element
                        iResult = dicFaultBaseElementLength[oVersion.Major];
                    }
                    else
                    {
                        iResult = 0;
                    }
                    break;
                }
                case EFaultEntryElementType.DiagDetailElement:
                {
                    if(dicFaultBaseElementLength.ContainsKey(oVersion.Major))
                    {
                        // The detail part is whatever follows the base header, and it is clamped
                        // at 0 when the entry is shorter than the header. Example: length 20 with
                        // a header of 5 gives 15.
                        iResult = intFaultEntryLength - dicFaultBaseElementLength[oVersion.Major];

                        if (iResult < 0)
                        {
                            iResult = 0;
                        }
                    }
                    else
                    {
                        iResult = 0;
                    }
                    break;
                }
                // A non-diag entry has no header, so the whole entry counts as its element.
                case EFaultEntryElementType.NonDiagElement:
                {
                    iResult = intFaultEntryLength;
                    break;
                }
                default:
                {
                    iResult = intFaultEntryLength;
                    break;
                }
            }
            return iResult;
        }

        /// <summary>
        /// @brief
        /// Gives back the pattern for a given fault entry element
        /// </summary>
        /// <param name="oFEET">one of the supported EFaultEntryElementType</param>
        /// <param name="oVersion">fault entry version</param>
        /// <param name="intFaultNumber"> Fault number</param>
        /// <param name="intFaultEntryLength">length of fault entry</param>
        /// <param name="bFaultEntryDefined"> returns true, if especially this version + fault number is parsed, if not it returns false</param>
        /// <param name="iSnapShotNumber"> This returns the number, that tells which snapshot is used</param>
        /// <param name="sFaultEntryDisplayed"> This returns the raw interpreted fault entry ("binary display" on binary fault-entries)</param>

        /// <returns>fault entry pattern</returns>
        public String getDataElementPattern(EFaultEntryElementType oFEET, Version oVersion, int intFaultNumber, int intFaultEntryLength, out bool bFaultEntryDefined,out String sFaultEntryDisplayed, out int iSnapshotNumber, out Func<Byte[], String> dFullReplaceDelegate)
        {
            String sResult;

            // Stays true for every type except DiagDetailElement, where the derived
            // getDiagElementPattern decides. sFaultEntryDisplayed is always returned empty here.
            bFaultEntryDefined = true;
            iSnapshotNumber = -1;
            dFullReplaceDelegate = null;

            sFaultEntryDisplayed = "";

            switch (oFEET)
            {
                case EFaultEntryElementType.DiagBaseElement:
                {
                    if(dicFaultBaseElementPattern.ContainsKey(oVersion.Major))
                    {
                        sResult = dicFaultBaseElementPattern[oVersion.Major];
                        // For the base header, the major version itself serves as the snapshot
                        // number. When the version is unknown, the number is -1.
                        iSnapshotNumber = oVersion.Major;
                    }
                    else
                    {
                        sResult = "Unknown fault entry format or no data available:";
                        iSnapshotNumber = -1;
                    }
                    break;
                }
                case EFaultEntryElementType.DiagDetailElement:
                {
                    dFullReplaceDelegate =null;
                    sResult = getDiagElementPattern( oVersion,  intFaultNumber,  intFaultEntryLength, out bFaultEntryDefined, out iSnapshotNumber, out dFullReplaceDelegate);
                    break;
                }          
                case EFaultEntryElementType.NonDiagElement:
                {
                    if (dicFaultNonDiagElementPattern.ContainsKey(intFaultEntryLength))
                    {
                        sResult = dicFaultNonDiagElementPattern[intFaultEntryLength];
                    }
                    else
                    {
                        sResult = "Unknown fault entry format or no data available:";
                    }
                    break;
                }
                default:
                {
                    sResult = "Unknown fault entry format or no data available:";
                    break;
                }
            }
            return sResult;
        }
        

        /// <summary>
        /// @brief
        /// calculates out of the first four byte in a fault-entry-array the system-time
        /// </summary>
        /// <param name="oVersion">the Version of the loaded fault entry</param>
        /// <param name="btar">the array which contains the data including the start time </param>
        /// <returns></returns>
        public uint getSystemTime(Version oVersion, Byte[] btar)
        {
            try
            {
                if(dictFaultBaseElementSystemTime.ContainsKey(oVersion.Major))
                {
                    // we reached the right point in our array, now calculate according to our pattern the UInt32
                    int iByteArrayStartPoint = dictFaultBaseElementSystemTime[oVersion.Major].Item1;
                    int iByteArrayLength = dictFaultBaseElementSystemTime[oVersion.Major].Item2;
                    // Needs the whole field to be inside the array and at most four bytes long. A
                    // null array turns the left side into null, so the check fails and 0 is
                    // returned instead of throwing.
                    if(btar?.Length >= iByteArrayStartPoint + iByteArrayLength && iByteArrayLength <=4)
                    {
                        // A field shorter than four bytes lands in the low bytes of a zeroed
                        // buffer. BitConverter uses the machine's byte order, which is
                        // little-endian on .NET Framework targets, so bytes 01 02 read as 0x0201 =
                        // 513.
                        Byte[] btarDataForUInt = new Byte[4];

                        Array.Copy(btar, iByteArrayStartPoint, btarDataForUInt, 0, iByteArrayLength);

                        return BitConverter.ToUInt32(btarDataForUInt, 0);
                    }
                    else
                    {
                        return 0;
                    }
                } // if version-array completed; needs some more elements so we know the desired element bytes length
                else
                {
                    return 0;
                }
            }
            catch(Exception oEx)
            {
                // Any failure, including a version that is null or a lookup table the derived
                // class never filled, gives 0. Callers such as getSystemTimeOffsetString read 0 as
                // "no time".
                return 0;
            }

        }

        public String getSystemTimeOffsetString(Version oVersion, Byte[] btar, uint uiOperationTimeInSec, bool bAbsolute, bool bDisplayFormattedTime = false)
        {
            uint uiSystemTimeInSec = getSystemTime(oVersion, btar);

            return getSystemTimeOffsetString(oVersion, uiSystemTimeInSec, uiOperationTimeInSec, bAbsolute, bDisplayFormattedTime);
        }

        public String getSystemTimeOffsetString(Version oVersion, uint uiSystemTimeInSec, uint uiOperationTimeInSec, bool bAbsolute, bool bDisplayFormattedTime = false)
        {

            // Zero on either side means the time is unknown, so the text "0" comes back instead of
            // a difference. The subtraction is done in long, so an operation time earlier than the
            // system time gives a negative value rather than wrapping around as uint.
            if( uiOperationTimeInSec != 0 && uiSystemTimeInSec != 0)
            {
                return getTimeString((long)uiOperationTimeInSec - (long)uiSystemTimeInSec, bAbsolute, bDisplayFormattedTime);
            }
            else
            {
                return "0";
            }
        }

        /// <summary>
        /// Always formats the magnitude of the difference; the sign only shows when bAbsolute is
        /// false and the value is negative. Example: -90061 s gives "1 days 01:01:01 (-)" in
        /// formatted mode, or "-1d01:01:01" in compact mode.
        /// </summary>
        public String getTimeString(long iTimeInSec, bool bAbsolute, bool bDisplayFormattedTime = false)
        {
            long uiPosTime = Math.Abs(iTimeInSec);
            String sTime = "";
            if (bDisplayFormattedTime)
            {
                // The days are split out first, then hours and minutes are taken from what is
                // left. Example: 200000 s gives 2 days, then 200000 % 86400 = 27200, which gives
                // 07:33:20.
                sTime = ((int)(uiPosTime / (24 * 3600))).ToString() + " days " + ((int)(uiPosTime % (24 * 3600) / 3600)).ToString("D2") + ":" + ((int)(uiPosTime % (24 * 3600) % 3600 / 60)).ToString("D2") + ":" + ((int)(uiPosTime % (24 * 3600) % 3600 % 60)).ToString("D2");

                if (!bAbsolute && iTimeInSec < 0)
                {
                    sTime += String.Format(" (-)");
                }

            }
            else
            {
                sTime = ((int)(uiPosTime / (24 * 3600))).ToString() + "d" + ((int)(uiPosTime % (24 * 3600) / 3600)).ToString("D2") + ":" + ((int)(uiPosTime % (24 * 3600) % 3600 / 60)).ToString("D2") + ":" + ((int)(uiPosTime % (24 * 3600) % 3600 % 60)).ToString("D2");

                if (!bAbsolute && iTimeInSec < 0)
                {
                    sTime = "-" + sTime;
                }
            }
            return sTime;
        }
        /// <summary>
        /// @brief
        /// Gives back the pattern for the system time part of the fault entry
        /// </summary>
        /// <param name="oVersion">fault entry version</param>
        /// 
        /// <returns>system time format</returns>
        public String getSystemTimePattern(Version oVersion)
        {
            String sResult;

            // This throws if dictFaultBaseElementPatternSystemTime was never created, unlike
            // getBaseElementSystemTimeHT, which guards against null.
            if (dictFaultBaseElementPatternSystemTime.ContainsKey(oVersion.Major))
            {
                sResult = dictFaultBaseElementPatternSystemTime[oVersion.Major];
            }
            else
            {
                sResult = "Unknown fault entry format or no data available:";
            }
            return sResult;
        }
        #endregion
        #endregion
    }
}
