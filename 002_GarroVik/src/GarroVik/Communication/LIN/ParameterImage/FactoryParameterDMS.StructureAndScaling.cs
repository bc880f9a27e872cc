/*
 * Keeps per-version parameter definitions for a factory image and converts each parameter between
 * a raw firmware integer and a decimal PC value. The constructor runs BuildParameterStructure,
 * which resets the version dictionaries and calls one builder per supported version; a single
 * version can also be rebuilt on demand by its key. SetMinMaxDataTypeLimits derives missing limits
 * from each parameter's bit width by scaling the firmware extremes through ScaleToPCFunction.
 * ScaleToFWFunction and ScaleToPCFunction apply the generic Scaling and Multiplier, after special
 * handling for certain parameter IDs, some of which read other parameters' values.
 * CalculatePayloadSize sums byte widths, and ParseThreading runs ParseInternal on a worker thread
 * while keeping the GUI responsive.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using GarroVik.Communication.LIN.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Interfaces;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;
using System.Threading;
using GarroVik.Communication.Utilities;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// Reads as 0.0.0 through FactoryConfigVersion until it is assigned elsewhere.
        /// </summary>
        private Version oFactoryConfigVersion = new Version(0, 0, 0);
        /// <summary>
        /// Image size in bytes per configuration version; its keys are also what SupportedVersions
        /// reports.
        /// </summary>
        protected Dictionary<Version, int> dictFactoryImageSizes = new Dictionary<Version, int>();
        /// <summary>
        /// Parameter definitions per version, keyed by an int and kept sorted by that key; complex
        /// entries carry a nested list of the same form.
        /// </summary>
        protected Dictionary<Version, SortedList<int, SParameterDefinition>> oParameterSetDefinitions = new Dictionary<Version, SortedList<int, SParameterDefinition>>();
        protected Dictionary<Version, Dictionary<int, SParameterDefinition>> oParameterSetDefinitionsDict = new Dictionary<Version, Dictionary<int, SParameterDefinition>>();
        private SEEPROMImageParsedElements oMFTHeader;

        /// <summary>
        /// The structure is built first, in lazy mode, so the definition dictionaries exist before
        /// Init runs.
        /// </summary>
        public FactoryParameterDMS()
        {
            this.BuildParameterStructure(true);
            Init();
        }

        /// <summary>
        /// The caller-info arguments are forwarded explicitly, so the log records the original call
        /// site and not this wrapper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel = EDebugLevel.INFORMATION, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Wraps the ready-made text in a Lazy&lt;string&gt; so that all messages go through the
        /// single lazy overload below.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port = null, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Tags every message with C_DEBUG_NAME and the current thread ID, both deferred through
        /// Lazy&lt;string&gt; like the message text.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// The hex dump is built inside the Lazy, so the conversion only happens when the text is
        /// read; BitConverter gives hyphen-separated bytes, e.g. {0x01, 0xAB} becomes "01-AB", and
        /// null or empty data is written as "null|empty".
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (data != null && data.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum);
        }

        #region IFactoryParameter Members
        /// <summary>
        /// Returns a fresh list of the versions that have an image size, or an empty list if the
        /// size dictionary is null, so callers can change the result without touching this object.
        /// </summary>
        public List<Version> SupportedVersions
        {
            get
            {
                if (dictFactoryImageSizes != null)
                    return dictFactoryImageSizes.Keys.ToList();

                return new List<Version>();
            }
        }

        private LazyDictionary<Version, SortedList<int, SParameterDefinition>> oLazyParameterSetDefinitions { get; set; }

        public LazyDictionary<Version, SortedList<int, SParameterDefinition>> ParameterSetDefinitions
        {
            get { return oLazyParameterSetDefinitions; }
        }

        private LazyDictionary<Version, Dictionary<int, SParameterDefinition>> oLazyParameterSetDefinitionsDict { get; set; }

        public LazyDictionary<Version, Dictionary<int, SParameterDefinition>> ParameterSetDefinitionsDict
        {
            get { return oLazyParameterSetDefinitionsDict; }
        }

        /// <summary>
        /// Per-version list of ints, recreated whenever the whole structure is rebuilt.
        /// </summary>
        protected Dictionary<Version, List<int>> ParameterBaseFWCalculation { get; set; }

        public Version FactoryConfigVersion { get { return oFactoryConfigVersion; } }

        public bool UseThreading { get; set; }

        /// <summary>
        /// Sleep(0) gives up the rest of the current time slice to any other ready thread without
        /// actually pausing.
        /// </summary>
        private void DebugSleep()
        {
            Thread.Sleep(0);
        }

        /// <summary>
        /// Derived classes override this to produce an instance of their own type; the base version
        /// always creates a new FactoryParameterDMS.
        /// </summary>
        protected virtual IFactoryParameter getFactoryParameterObject()
        {
            return new FactoryParameterDMS();
        }

        /// <summary>
        /// All three collections are replaced before the builders run, so a rebuild never keeps
        /// entries from an earlier call; the builders are called in fixed order from 0.3.0 to 1.5.0
        /// and all receive the same lazyLoad flag.
        /// </summary>
        protected virtual void BuildParameterStructure(bool lazyLoad = false)
        {
            #region BuildParameterStructure
            oParameterSetDefinitions = new Dictionary<Version, SortedList<int, SParameterDefinition>>();
            dictFactoryImageSizes = new Dictionary<Version, int>();
            ParameterBaseFWCalculation = new Dictionary<Version, List<int>>();
            BuildParameterStructure030(lazyLoad);
            BuildParameterStructure040(lazyLoad);
            BuildParameterStructure100(lazyLoad);
            BuildParameterStructure110(lazyLoad);
            BuildParameterStructure120(lazyLoad);
            BuildParameterStructure130(lazyLoad);
            BuildParameterStructure140(lazyLoad);
            BuildParameterStructure150(lazyLoad);
            #endregion
        }

        protected virtual void BuildParameterStructure(Version key)
        {
            #region BuildParameterStructure

            if (key.CompareTo(new Version(1, 5, 0)) == 0)
                this.BuildParameterStructure150(false);
            else if (key.CompareTo(new Version(1, 4, 0)) == 0)
                this.BuildParameterStructure140(false);
            else if (key.CompareTo(new Version(1, 3, 0)) == 0)
                this.BuildParameterStructure130(false);
            else if (key.CompareTo(new Version(1, 2, 0)) == 0)
                this.BuildParameterStructure120(false);
            else if (key.CompareTo(new Version(1, 1, 0)) == 0)
                this.BuildParameterStructure110(false);
            else if (key.CompareTo(new Version(1, 0, 0)) == 0)
                this.BuildParameterStructure100(false);
            else if (key.CompareTo(new Version(0, 3, 0)) == 0)
                this.BuildParameterStructure030(false);
            else if (key.CompareTo(new Version(0, 4, 0)) == 0)
                this.BuildParameterStructure040(false);

            #endregion
        }

        /// <summary>
        /// Exports one version's definitions as text, one line per parameter with its ID and
        /// description separated by a tab.
        /// </summary>
        private bool SaveParameterList(Version key)
        {
            StringBuilder sb = new StringBuilder();
            // The file name carries the version and a timestamp down to seconds, so each export
            // writes a new file unless two happen within the same second.
            string FPath = "c:\\LD_Logs\\DMS_FactoryParameterExport_" + key.ToString() + "_" + DateTime.Now.ToString("yyMMdd-HHmmss") + ".log";

            // An unknown version returns false before any file is written.
            if (ParameterSetDefinitions.ContainsKey(key))
            {
                sb.AppendLine("=================================================");
                sb.AppendLine("FactoryParameter Version: " + key.ToString());
                sb.AppendLine("=================================================\r\n");

                foreach (var item in ParameterSetDefinitions[key])
                {
                    sb.AppendLine(item.Value.ParameterID.ToString() + "\t" + item.Value.Description);

                    // The null-conditional makes a null sub-list compare as false, so only complex
                    // entries with children get indented "=>" lines.
                    if (item.Value.ParameterList?.Count > 0)
                    {
                        foreach (var subItem in item.Value.ParameterList)
                            sb.AppendLine("  =>\t" + subItem.Value.ParameterID.ToString() + "\t" + subItem.Value.Description);
                    }
                }
            }
            else
                return false;

            try
            {
                // ASCII encoding turns any non-ASCII character in a description into '?'.
                File.WriteAllText(FPath, sb.ToString(), Encoding.ASCII);
            }
            catch (Exception)
            {
                // Any write failure, such as a missing directory or denied access, is reported
                // only as a false return.
                return false;
            }
            return true;
        }

        /// <summary>
        /// Maps each current setting to a pair of firmware values: Item1 is the raw value stored
        /// for 7192/7194, and Item2 is the flag stored for 7193/7195. Every (Item1, Item2) pair
        /// occurs only once, so the reverse search in ScaleToPCFunction finds at most one key; e.g.
        /// Current_19_80mA is stored as 2 with the flag set.
        /// </summary>
        private Dictionary<EChargeDischargeCurrent, Tuple<int, bool>> ChargeDischargeCurrentLookup { get; set; } = new Dictionary<EChargeDischargeCurrent, Tuple<int, bool>>()
            {
               { EChargeDischargeCurrent.Current_9_90mA,   new Tuple<int, bool>(2, false) },
               { EChargeDischargeCurrent.Current_15_55mA,  new Tuple<int, bool>(3, false) },
               { EChargeDischargeCurrent.Current_19_80mA,  new Tuple<int, bool>(2, true) },
               { EChargeDischargeCurrent.Current_21_15mA,  new Tuple<int, bool>(4, false) },

               { EChargeDischargeCurrent.Current_26_95mA,  new Tuple<int, bool>(5, false) },
               { EChargeDischargeCurrent.Current_31_10mA,  new Tuple<int, bool>(3, true) },
               { EChargeDischargeCurrent.Current_32_45mA,  new Tuple<int, bool>(6, false) },
               { EChargeDischargeCurrent.Current_38_10mA,  new Tuple<int, bool>(7, false) },

               { EChargeDischargeCurrent.Current_42_30mA,  new Tuple<int, bool>(4, true) },
               { EChargeDischargeCurrent.Current_43_40mA,  new Tuple<int, bool>(8, false) },
               { EChargeDischargeCurrent.Current_49_00mA,  new Tuple<int, bool>(9, false) },
               { EChargeDischargeCurrent.Current_53_90mA,  new Tuple<int, bool>(5, true) },

               { EChargeDischargeCurrent.Current_54_25mA,  new Tuple<int, bool>(10, false) },
               { EChargeDischargeCurrent.Current_59_70mA,  new Tuple<int, bool>(11, false) },
               { EChargeDischargeCurrent.Current_64_85mA,  new Tuple<int, bool>(12, false) },
               { EChargeDischargeCurrent.Current_64_90mA,  new Tuple<int, bool>(6, true) },

               { EChargeDischargeCurrent.Current_70_15mA,  new Tuple<int, bool>(13, false) },
               { EChargeDischargeCurrent.Current_75_20mA,  new Tuple<int, bool>(14, false) },
               { EChargeDischargeCurrent.Current_76_20mA,  new Tuple<int, bool>(7, true) },
               { EChargeDischargeCurrent.Current_80_40mA,  new Tuple<int, bool>(15, false) },

               { EChargeDischargeCurrent.Current_85_05mA,  new Tuple<int, bool>(16, false) },
               { EChargeDischargeCurrent.Current_86_80mA,  new Tuple<int, bool>(8, true) },
               { EChargeDischargeCurrent.Current_90_15mA,  new Tuple<int, bool>(17, false) },
               { EChargeDischargeCurrent.Current_94_90mA,  new Tuple<int, bool>(18, false) },

               { EChargeDischargeCurrent.Current_98_00mA,  new Tuple<int, bool>(9, true) },
               { EChargeDischargeCurrent.Current_99_80mA,  new Tuple<int, bool>(19, false) },
               { EChargeDischargeCurrent.Current_104_45mA, new Tuple<int, bool>(20, false) },
               { EChargeDischargeCurrent.Current_108_50mA, new Tuple<int, bool>(10, true) },

               { EChargeDischargeCurrent.Current_109_20mA, new Tuple<int, bool>(21,false) },
               { EChargeDischargeCurrent.Current_113_70mA, new Tuple<int, bool>(22, false) },
               { EChargeDischargeCurrent.Current_118_35mA, new Tuple<int, bool>(23, false) },
               { EChargeDischargeCurrent.Current_119_40mA, new Tuple<int, bool>(11, true) },

               { EChargeDischargeCurrent.Current_122_65mA, new Tuple<int, bool>(24, false) },
               { EChargeDischargeCurrent.Current_127_15mA, new Tuple<int, bool>(25, false) },
               { EChargeDischargeCurrent.Current_129_70mA, new Tuple<int, bool>(12, true) },
               { EChargeDischargeCurrent.Current_131_40mA, new Tuple<int, bool>(26, false) },

               { EChargeDischargeCurrent.Current_135_75mA, new Tuple<int, bool>(27, false) },
               { EChargeDischargeCurrent.Current_139_80mA, new Tuple<int, bool>(28, false) },
               { EChargeDischargeCurrent.Current_140_30mA, new Tuple<int, bool>(13, true) },
               { EChargeDischargeCurrent.Current_144_00mA, new Tuple<int, bool>(29, false) },

               { EChargeDischargeCurrent.Current_147_95mA, new Tuple<int, bool>(30, false) },
               { EChargeDischargeCurrent.Current_150_40mA, new Tuple<int, bool>(14, true) },
               { EChargeDischargeCurrent.Current_152_00mA, new Tuple<int, bool>(31, false) },
               { EChargeDischargeCurrent.Current_160_80mA, new Tuple<int, bool>(15, true) },

               { EChargeDischargeCurrent.Current_170_10mA, new Tuple<int, bool>(16, true) },
               { EChargeDischargeCurrent.Current_180_30mA, new Tuple<int, bool>(17, true) },
               { EChargeDischargeCurrent.Current_189_80mA, new Tuple<int, bool>(18, true) },
               { EChargeDischargeCurrent.Current_199_60mA, new Tuple<int, bool>(19, true) },
               { EChargeDischargeCurrent.Current_208_90mA, new Tuple<int, bool>(20, true) },
               { EChargeDischargeCurrent.Current_218_40mA, new Tuple<int, bool>(21, true) },
               { EChargeDischargeCurrent.Current_227_40mA, new Tuple<int, bool>(22, true) },
               { EChargeDischargeCurrent.Current_236_70mA, new Tuple<int, bool>(23, true) },
               { EChargeDischargeCurrent.Current_245_30mA, new Tuple<int, bool>(24, true) },
               { EChargeDischargeCurrent.Current_254_30mA, new Tuple<int, bool>(25, true) },
               { EChargeDischargeCurrent.Current_262_80mA, new Tuple<int, bool>(26, true) },
               { EChargeDischargeCurrent.Current_271_50mA, new Tuple<int, bool>(27, true) },
               { EChargeDischargeCurrent.Current_279_60mA, new Tuple<int, bool>(28, true) },
               { EChargeDischargeCurrent.Current_288_00mA, new Tuple<int, bool>(29, true) },
               { EChargeDischargeCurrent.Current_295_90mA, new Tuple<int, bool>(30, true) },
               { EChargeDischargeCurrent.Current_304_00mA, new Tuple<int, bool>(31, true) }
            };

        /// <summary>
        /// Returns -1 for a version that has no registered size, so callers must check for a
        /// negative value before using the result.
        /// </summary>
        public int GetFactoryImageSize(Version oConfigRev)
        {
            if (dictFactoryImageSizes.ContainsKey(oConfigRev))
                return dictFactoryImageSizes[oConfigRev];
            else
                return -1;
        }

        /// <summary>
        /// Derives the raw range from the bit width, e.g. 8 bits signed gives -128..127, and 8 bits
        /// unsigned or unspecified gives 0..255. The range is then scaled to PC units; the 1L
        /// shifts keep widths above 31 bits in long arithmetic.
        /// </summary>
        private void CalcPCMinMaxOfFWDataDefinition(SParameterDefinition oParameter, ref decimal decMinValue, ref decimal decMaxValue)
        {
            long intFWMaxValue = 0, intFWMinValue = 0;

            int bitcount = oParameter.Bitcount;

            switch (oParameter.SignedEn)
            {
                case ESigned.SIGNED:
                    intFWMinValue = -(1L << (bitcount - 1));
                    intFWMaxValue = (1L << (bitcount - 1)) - 1L;
                    break;

                case ESigned.UNSIGNED:
                    intFWMinValue = 0;
                    intFWMaxValue = (1L << bitcount) - 1L;
                    break;

                case ESigned.NOT_SPECIFIED:
                    intFWMinValue = 0;
                    intFWMaxValue = (1L << bitcount) - 1L;
                    break;
            }

            CalcPCMinMaxOfFWDataDefinition(oParameter, intFWMaxValue, intFWMinValue, ref decMinValue, ref decMaxValue);
        }

        /// <summary>
        /// Each bound is scaled separately, so a failure in one leaves the other intact; a bound
        /// whose scaling throws becomes 0.
        /// </summary>
        private void CalcPCMinMaxOfFWDataDefinition(SParameterDefinition oParameter, long intFWMaxValue, long intFWMinValue, ref decimal decMinValue, ref decimal decMaxValue)
        {
            try
            {

                decMaxValue = ScaleToPCFunction(oParameter, intFWMaxValue);

            }
            catch (Exception)
            {
                decMaxValue = 0;
            }

            try
            {
                decMinValue = ScaleToPCFunction(oParameter, intFWMinValue);
            }
            catch (Exception)
            {
                decMinValue = 0;
            }
        }

        /// <summary>
        /// Scales a single raw unit, giving the PC step size; e.g. Scaling 2 and Multiplier 10 give
        /// 1 × 4 / 10 = 0.4.
        /// </summary>
        private decimal CalcPCValueIncrementOfFWLSB(SParameterDefinition oParameter)
        {
            return ScaleToPCFunction(oParameter, 1);
        }

        /// <summary>
        /// Returns a new sorted list in which parameters with Min and Max both 0 get limits derived
        /// from their bit width. Entries with any non-zero limit pass through as they are, and
        /// complex entries are handled by recursing into their sub-list.
        /// </summary>
        protected SortedList<int, SParameterDefinition> SetMinMaxDataTypeLimits(SortedList<int, SParameterDefinition> slParameter, bool bRound)
        {
            SortedList<int, SParameterDefinition> slResult = new SortedList<int, SParameterDefinition>();

            foreach (var item in slParameter)
            {
                if (item.Value.ParameterTypeEn == EFWParameterType.COMPLEX)
                {
                    SParameterDefinition parameter = item.Value;
                    parameter.ParameterList = SetMinMaxDataTypeLimits(item.Value.ParameterList, bRound);
                    slResult.Add(item.Key, parameter);
                    continue;
                }

                // Both limits at zero is taken to mean "not set"; a parameter whose real range is
                // exactly 0..0 would therefore be recomputed.
                if (item.Value.Min == 0 && item.Value.Max == 0)
                {
                    decimal min = 0;
                    decimal max = 0;

                    CalcPCMinMaxOfFWDataDefinition(item.Value, ref min, ref max);

                    SParameterDefinition p = item.Value;

                    // Rounding moves both limits inward to NumericPrecision decimals. For example,
                    // with precision 2, a min of 0.123 rounds up to 0.13, -1.234 rounds up to
                    // -1.23, and a max of 3.987 rounds down to 3.98, so the rounded limits stay
                    // inside the raw range.
                    if (bRound)
                    {
                        decimal roundedMin = min;
                        decimal roundedMax = max;

                        if (min >= 0)
                            roundedMin = (decimal)Math.Ceiling((double)min * (double)Math.Pow(10, p.NumericPrecision)) / (decimal)Math.Pow(10, p.NumericPrecision);

                        else
                            roundedMin = (decimal)Math.Ceiling((double)min * (double)Math.Pow(10, p.NumericPrecision)) / (decimal)Math.Pow(10, p.NumericPrecision);

                        if (max >= 0)
                            roundedMax = (decimal)Math.Floor((double)max * (double)Math.Pow(10, p.NumericPrecision)) / (decimal)Math.Pow(10, p.NumericPrecision);
                        else
                            roundedMax = (decimal)Math.Floor((double)max * (double)Math.Pow(10, p.NumericPrecision)) / (decimal)Math.Pow(10, p.NumericPrecision);

                        // Max and Min are swapped into order because scaling by a negative
                        // Multiplier turns the raw maximum into the smaller PC value; e.g. 0..255
                        // with Multiplier -1 gives 0 and -255.
                        p.Max = Math.Max(roundedMin, roundedMax);
                        p.Min = Math.Min(roundedMin, roundedMax);
                    }
                    else
                    {
                        // Without rounding, the limits are stored exactly as computed, without the
                        // reordering applied in the rounded branch.
                        p.Min = min;
                        p.Max = max;
                    }

                    slResult.Add(item.Key, p);
                }
                else
                    slResult.Add(item.Key, item.Value);
            }

            return slResult;
        }

        private SortedList<int, SParameterDefinition> _GetPayloadDataInternal_slParameterSet = new SortedList<int, SParameterDefinition>();

        private Dictionary<int, decimal> _GetPayloadDataInternal_dictReCalculatedPCValues = new Dictionary<int, decimal>();

        private Dictionary<Version, List<string>> ResponsibiltyFilter = new Dictionary<Version, List<string>>();

        /// <summary>
        /// Converts a PC value to a raw firmware integer. FW_PARAMETER entries with a listed ID
        /// ignore dValue and are derived from other entries in dictPCValues; other entries
        /// transform dValue itself. Every dictPCValues key a case reads must be present, or the
        /// dictionary indexer throws KeyNotFoundException.
        /// </summary>
        private long ScaleToFWFunction(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues)
        {
            decimal dValueLocal = dValue;
            // Convert.ToInt64 throws OverflowException for a value outside the long range, so such
            // input fails before any scaling.
            long result = Convert.ToInt64(dValueLocal);

            if (parameter.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
            {
                switch (parameter.ParameterID)
                {
                    case 7193:
                        // The flag half of the lookup pair, taken from the setting chosen in 7192,
                        // becomes 1 or 0 for this firmware value.
                        dValueLocal = Convert.ToDecimal(ChargeDischargeCurrentLookup[(EChargeDischargeCurrent)dictPCValues[7192]].Item2);
                        break;
                    case 7195:
                        dValueLocal = Convert.ToDecimal(ChargeDischargeCurrentLookup[(EChargeDischargeCurrent)dictPCValues[7194]].Item2);
                        break;
                    case 7142:
                        // Several firmware values are products of other PC values, so those inputs
                        // must already be final before this parameter is converted.
                        dValueLocal = (dictPCValues[7153] * dictPCValues[7179] * dictPCValues[7180] * dictPCValues[7181]);
                        break;
                    case 7184:
                        dValueLocal = (dictPCValues[7180] * dictPCValues[7181]);
                        break;
                    case 7185:
                        dValueLocal = (dictPCValues[7180] * dictPCValues[7182]);
                        break;
                    case 7149:
                        dValueLocal = ((dictPCValues[7153] * dictPCValues[7151]) * dictPCValues[7180] * dictPCValues[7181]);
                        break;
                    case 7148:
                        // Decimal division throws DivideByZeroException when the 7139 value is 0.
                        dValueLocal = dictPCValues[7147] / dictPCValues[7139];
                        break;
                    case 7152:
                        dValueLocal = (dictPCValues[7153] * dictPCValues[7183] * dictPCValues[7180] * dictPCValues[7181]);
                        break;
                    case 7162:
                        // The factor chosen from 7161 is 10 when that value exceeds 5 and 20
                        // otherwise; cases 7162 through 7267 all use the same rule, each with its
                        // own power of two read from another entry.
                        dValueLocal = (decimal)(Math.Round((5.0 / ((Math.Pow(2, 10) - 1) * Convert.ToDouble(dictPCValues[7161] > 5 ? 10 : 20) * (double)dictPCValues[7161] / 1000))
                                        * 1.0 / 1000 * Math.Pow(2, 9) * Math.Pow(2, (double)dictPCValues[7163])));
                        break;

                    case 7165:
                        dValueLocal = (decimal)(Math.Round((5.0 / ((Math.Pow(2, 10) - 1) * Convert.ToDouble(dictPCValues[7161] > 5 ? 10 : 20) * (double)dictPCValues[7161] / 1000))
                                        * Math.Pow(2, 9) * Math.Pow(2, (double)dictPCValues[7166])));
                        break;

                    case 7168:
                        dValueLocal = (decimal)(Math.Round((5000.0 / ((Math.Pow(2, 10) - 1) * Convert.ToDouble(dictPCValues[7161] > 5 ? 10 : 20) * (double)dictPCValues[7161] / 1000))
                                        * Math.Pow(2, (double)dictPCValues[7169])));
                        break;

                    case 7171:
                        dValueLocal = (decimal)(Math.Round((5000.0 / ((Math.Pow(2, 10) - 1) * Convert.ToDouble(dictPCValues[7161] > 5 ? 10 : 20) * (double)dictPCValues[7161] / 1000))
                                        * Math.Pow(2, (double)dictPCValues[7172]) / Math.Sqrt(2)));
                        break;

                    case 7158:
                        // Stores only the factor itself; e.g. a 7161 value of 6 gives 10, and a
                        // value of 5 gives 20.
                        dValueLocal = Convert.ToDecimal(dictPCValues[7161] > 5 ? 10 : 20);
                        break;

                    case 7265:
                        dValueLocal = Math.Round(5 / ((decimal)(Math.Pow(2, 10) - 1) *
                              Convert.ToDecimal(dictPCValues[7161] > 5 ? 10 : 20) * dictPCValues[7161] / 1000)
                              * (decimal)(1.0 / 1000 * Math.Pow(2, 9) * Math.Pow(2, (double)dictPCValues[7266])) * (decimal)Math.Sqrt(3));
                        break;

                    case 7267:
                        dValueLocal = Math.Round(5 / ((decimal)(Math.Pow(2, 10) - 1) * Convert.ToDecimal(dictPCValues[7161] > 5 ? 10 : 20) *
                                dictPCValues[7161] / 1000) * (decimal)Math.Pow(2, 9) * (decimal)Math.Pow(2, (double)dictPCValues[7268]) * 10);
                        break;
                }
            }
            else
            {
                switch (parameter.ParameterID)
                {
                    case 7192:
                        // On the PC side, 7192 holds the enum value of a current setting; its
                        // lookup pair's Item1 is the raw value. A value missing from the table
                        // throws KeyNotFoundException.
                        dValueLocal = (decimal)ChargeDischargeCurrentLookup[(EChargeDischargeCurrent)dictPCValues[7192]].Item1;
                        break;
                    case 7194:
                        dValueLocal = (decimal)ChargeDischargeCurrentLookup[(EChargeDischargeCurrent)dictPCValues[7194]].Item1;
                        break;
                    case 7160:
                        // Inverse of the PC-side formula for 7160: v × 1023 / 100, so 50 becomes
                        // 511.5, which Math.Round's round-half-to-even turns into 512.
                        dValueLocal = (decimal)Math.Round(((double)(5.0m * dValueLocal / 100
                            )
                            / (5.0 / ((Math.Pow(2, 10) - 1)))));
                        break;

                    case 7157:
                        // The inverse of the × 360 applied by ScaleToPCFunction; e.g. 720 becomes
                        // 2.
                        dValueLocal = dValueLocal / 360;
                        break;
                    case 7198:
                        dValueLocal = dValueLocal / 360;
                        break;
                    case 7204:
                        // Multiplies by 128, the inverse of the PC-side division; e.g. 2 becomes
                        // 256.
                        dValueLocal = (decimal)Math.Round(((double)dValueLocal * Math.Pow(2, 7)));
                        break;
                    case 7213:
                        // Reduces to (v + 999) / 1000, the inverse of the PC-side v × 1000 - 999;
                        // e.g. 1001 becomes 2.
                        dValueLocal = (decimal)(((double)dValueLocal * Math.Pow(2, 6) + Math.Pow(2, 6) *
                            1000 - 1 * Math.Pow(2, 6)) / (Math.Pow(2, 6) * 1000));
                        break;
                }
            }

            // The generic step divides by 2^Scaling and then multiplies by Multiplier, the reverse
            // of ScaleToPCFunction; a Multiplier of zero means no multiplier. For example, Scaling
            // 2 and Multiplier 10 turn 40 into 40 / 4 × 10 = 100.
            if (parameter.Scaling != 0)
            {
                dValueLocal = (decimal)((double)dValueLocal / Math.Pow(2, parameter.Scaling));
            }

            if (parameter.Multiplier != 0.0m)
            {
                dValueLocal *= parameter.Multiplier;
            }

            // Math.Round on decimal rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
            result = (long)Math.Round(dValueLocal);

            return result;
        }

        /// <summary>
        /// Converts a raw value to a PC value using the full set of raw values, because some IDs
        /// need a partner value. A missing ID is read as 0, but the 7192 and 7194 cases index their
        /// partners directly and throw if they are absent.
        /// </summary>
        private decimal ScaleToPCFunction(SParameterDefinition parameter, Dictionary<int, long> dictAllFWValues)
        {
            decimal dValue = Convert.ToDecimal(Convert.ToInt64((dictAllFWValues.ContainsKey(parameter.ParameterID) ? dictAllFWValues[parameter.ParameterID] : 0)));

            switch (parameter.ParameterID)
            {
                // Searches the table for the entry whose pair matches the raw gain and flag; the
                // result is that enum's integer value. If nothing matches, dValue keeps the raw
                // value, and the generic Scaling and Multiplier are still applied afterwards.
                case 7192:
                    long gain = dictAllFWValues[7192];
                    bool sign = Convert.ToBoolean(dictAllFWValues[7193]);

                    foreach (var item in ChargeDischargeCurrentLookup)
                    {
                        if (item.Value.Item1 == gain && item.Value.Item2 == sign)
                        {
                            dValue = (int)item.Key;
                            break;
                        }
                    }

                    break;
                case 7194:
                    gain = dictAllFWValues[7194];
                    sign = Convert.ToBoolean(dictAllFWValues[7195]);

                    foreach (var item in ChargeDischargeCurrentLookup)
                    {
                        if (item.Value.Item1 == gain && item.Value.Item2 == sign)
                        {
                            dValue = (int)item.Key;
                            break;
                        }
                    }

                    break;
                case 7160:
                    // Raw 512 becomes 512 × 5 / 1023 × 100 / 5 ≈ 50.05 at precision 2.
                    dValue = (decimal)Math.Round((double)dValue * (5.0 / (Math.Pow(2, 10) - 1)) * 100 / 5, parameter.NumericPrecision);
                    break;
                case 7157:
                    dValue = dValue * 360;
                    break;
                case 7198:
                    dValue = dValue * 360;
                    break;
                case 7204:
                    // Divides by 128, e.g. raw 256 becomes 2, and rounds to NumericPrecision
                    // digits.
                    dValue = (decimal)Math.Round((double)dValue / Math.Pow(2, 7), parameter.NumericPrecision);
                    break;
                case 7213:
                    // Simplifies to raw × 1000 - 999; e.g. raw 2 becomes 1001.
                    dValue = (decimal)(((double)dValue * Math.Pow(2, 6) * 1000 - Math.Pow(2, 6) * 1000 + 1 * Math.Pow(2, 6)) / Math.Pow(2, 6));
                    break;
            }

            return ScaleToPCFunction(parameter, dValue);
        }

        /// <summary>
        /// Generic scaling: multiplies by 2^Scaling and then divides by Multiplier, skipping either
        /// step when it is zero. For example, Scaling 2 and Multiplier 10 turn raw 100 into 100 × 4
        /// / 10 = 40. The double round trip can lose precision beyond about 15 significant digits.
        /// </summary>
        protected decimal ScaleToPCFunction(SParameterDefinition parameter, decimal dValue)
        {
            decimal result = Convert.ToDecimal(dValue);

            if (parameter.Scaling != 0)
            {
                result = (decimal)((double)result * Math.Pow(2, parameter.Scaling));
            }

            if (parameter.Multiplier != 0.0m)
            {
                result /= parameter.Multiplier;
            }

            return result;
        }


        /// <summary>
        /// Without a list, sums the byte widths of all top-level entries of the version, recursing
        /// into complex entries' sub-lists. With a list, each entry is counted only by its own
        /// Bitcount. An unknown version yields 0.
        /// </summary>
        private int CalculatePayloadSize(Version oConfigVersion, SortedList<int, SParameterDefinition> slParameterList = null)
        {
            int iPayloadLen = 0;

            // The version is passed through GetParsedVersion before the lookup, so the lookup uses
            // that form rather than the caller's own Version object.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

            if (slParameterList == null)
            {
                if (this.ParameterSetDefinitions.ContainsKey(oConfigVersion))
                {
                    foreach (var item in this.ParameterSetDefinitions[oConfigVersion])
                        if (item.Value.ParameterList != null)
                            iPayloadLen += CalculatePayloadSize(oConfigVersion, item.Value.ParameterList);
                        else
                            iPayloadLen += item.Value.Bitcount / 8 + Convert.ToInt32((item.Value.Bitcount % 8) > 0 ? 1 : 0);
                }
            }
            else
            {
                foreach (var item in slParameterList)
                    iPayloadLen += CalculateNumberOfBytes(item.Value.Bitcount);
            }

            return iPayloadLen;
        }

        /// <summary>
        /// Rounds bits up to whole bytes; e.g. 12 bits gives 2 and 16 bits gives 2.
        /// </summary>
        private int CalculateNumberOfBytes(int iBitcount)
        {
            return iBitcount / 8 + Convert.ToInt32((iBitcount % 8) > 0 ? 1 : 0);
        }

        private Dictionary<int, long> oPayload = new Dictionary<int, long>();

        /// <summary>
        /// Returns the internal dictionary itself, so changes made by callers are visible to this
        /// instance.
        /// </summary>
        public Dictionary<int, long> Payload
        {
            get { return oPayload; }
        }

        public SEEPROMImageParsedElements MFTHeader
        {
            get { return oMFTHeader; }
        }

        /// <summary>
        /// Starts as an empty array rather than null, so its length can be read before any data is
        /// assigned.
        /// </summary>
        private byte[] btarProductionData = new byte[0];

        /// <summary>
        /// Returns false when the definitions are null or the reparsed version has no entry.
        /// </summary>
        public bool IsConfigRevisionSupported(Version oConfigVersion)
        {
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

            return ParameterSetDefinitions?.ContainsKey(oConfigVersion) ?? false;
        }

        /// <summary>
        /// Runs ParseInternal on a background thread while this thread keeps pumping the GUI. The
        /// temporary variables are needed because a lambda cannot use the method's out parameters.
        /// </summary>
        private bool ParseThreading(Version oConfigVersion, byte[] btEEPROM, out List<string> lstErrors, out Dictionary<int, decimal> dictParsedPCValues, bool includePseudoPCParameter = false)
        {
            bool result = false;
            Boolean ConnectFinished = false;

            List<string> lstErrorsTMP = new List<string>();
            Dictionary<int, decimal> dictParsedPCValuesTMP = new Dictionary<int, decimal>();

            lstErrors = new List<string>();

            // Create thread
            Thread td = new Thread(() =>
            {
                // The flag is set only after ParseInternal returns normally.
                result = ParseInternal(oConfigVersion, btEEPROM, out lstErrorsTMP, out dictParsedPCValuesTMP);

                ConnectFinished = true;
                return;
            });

            // Start thread execution
            td.IsBackground = true;
            // IsBackground, set just before this, means the thread will not keep the process
            // alive; below-normal priority leaves the GUI thread more CPU time.
            td.Priority = ThreadPriority.BelowNormal;
            td.Start();

            // Wait for thread end
            while (!ConnectFinished)
            {
                // While is important otherwise on quitting the thread
                // the application still waits till the thread ends
                Communication.GUIUpdate();
                // Polls every 10 ms, calling GUIUpdate between polls, until the worker sets the
                // flag.
                Thread.Sleep(10);
            }

            // Join waits for the worker to exit completely before its results are copied into the
            // out parameters.
            td.Join();

            lstErrors.AddRange(lstErrorsTMP);
            dictParsedPCValues = dictParsedPCValuesTMP;

            return result;
        }

        #endregion
    }
}
