/*
 * Moves factory parameter images between a raw EEPROM layout, a firmware payload keyed by
 * parameter ID (oPayload) and PC-side decimal values, and converts PC values from one config
 * version to another. ParseInternal validates an image, fills oPayload with raw firmware values,
 * records the MFT header, config version and production data in fields, and turns the payload into
 * PC values. The Build overloads merge new PC or firmware values into that payload through
 * GetPayloadData and pass the result to a byte-array Build. A merge-build therefore depends on a
 * prior successful Parse. When UseThreading is set, the public entry points delegate their work to
 * a worker thread instead of the calling thread.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Xml.Serialization;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        #region declarations


        #endregion

        #region MethImpl


        #region IFactoryParameterening         

        public Boolean ConvertParameterImage(Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors)
        {
            // Passes an empty merge dictionary, so every target PC value comes either from the
            // source image values or from the target's default.
            return this.ConvertParameterImage(oSourceConfigVersion, dictSourcePCValues, oTargetConfigVersion, new Dictionary<int, decimal>(), out dictParsedPCValues, out missingParameter, out lstErrors);
        }

        /// <summary>
        /// Picks the threaded or direct conversion path by UseThreading. Both paths return the same
        /// outputs, and dictMissingOrMergePCParameter takes priority over the imported source
        /// values for any ID it contains.
        /// </summary>
        public Boolean ConvertParameterImage(Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion,
                                            Dictionary<int, decimal> dictMissingOrMergePCParameter, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors)
        {
            // Starts false but is always overwritten by one of the two branches below.
            Boolean bResult = false;

            if (UseThreading)
            {
                bResult = ConvertParameterImageTask(oSourceConfigVersion, dictSourcePCValues, oTargetConfigVersion, dictMissingOrMergePCParameter, out dictParsedPCValues, out missingParameter, out lstErrors);
            }
            else
            {
                bResult = ConvertParameterImageInternal(oSourceConfigVersion, dictSourcePCValues, oTargetConfigVersion, dictMissingOrMergePCParameter, out dictParsedPCValues, out missingParameter, out lstErrors);
            }


            return bResult;
        }

        /// <summary>
        /// Runs ConvertParameterImageInternal on a thread-pool task and waits for it on the calling
        /// thread, so the caller still blocks, but for at most one second. If the task does not
        /// finish in that time, the method reports false.
        /// </summary>
        private Boolean ConvertParameterImageTask(Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion,
                                                    Dictionary<int, decimal> dictMissingOrMergePCParameter, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors)
        {
            // Overwritten in both branches below, so the initial true never reaches the caller.
            Boolean bResult = true;

            // Out parameters of this method cannot be captured by the lambda, so the task writes
            // into these captured locals, which are copied to the out parameters afterwards.
            Dictionary<int, decimal> dictParsedPCValuesTMP = new Dictionary<int, decimal>();
            List<int> missingParameterTMP = new List<int>();
            List<string> lstErrorsTMP = new List<string>();

            //run parse operation as task, with a timeout of 1 sec
            Task<Boolean> oConvertTask = Task.Run(() => this.ConvertParameterImageInternal(oSourceConfigVersion,
                                                                        dictSourcePCValues,
                                                                        oTargetConfigVersion,
                                                                        dictMissingOrMergePCParameter,
                                                                        out dictParsedPCValuesTMP,
                                                                        out missingParameterTMP,
                                                                        out lstErrorsTMP));
            // Wait returns false when the task has not completed within 1000 ms; an exception
            // thrown inside the task surfaces here as an AggregateException, which is not caught
            // in this method.
            if (!oConvertTask.Wait(TimeSpan.FromMilliseconds(1000)))
            {
                bResult = false;
            }
            else
            {
                // Result is read only after Wait succeeded, so it does not block again.
                bResult = oConvertTask.Result;
            }

            // The outputs are taken from the captured locals after the wait. On timeout they hold
            // whatever the still-running task has assigned by that moment.
            dictParsedPCValues = dictParsedPCValuesTMP;
            missingParameter = missingParameterTMP;
            lstErrors = lstErrorsTMP;

            return bResult;
        }


        /// <summary>
        /// Builds the target version's PC value set one target definition at a time, then checks
        /// that the set can actually be built into an image. dictParsedPCValues is filled only when
        /// that build succeeds, so on any failure the caller receives an empty dictionary.
        /// lstErrors may be non-empty even when the method returns true, because clamped values are
        /// reported there.
        /// </summary>
        private Boolean ConvertParameterImageInternal(Version oSourceConfigVersion, Dictionary<int, decimal> dictSourcePCValues, Version oTargetConfigVersion,
                                                        Dictionary<int, decimal> dictMissingOrMergePCParameter, out Dictionary<int, decimal> dictParsedPCValues, out List<int> missingParameter, out List<string> lstErrors, Boolean bTreatExceededLimitsAsError = false)
        {
            // Stays true through clamping unless bTreatExceededLimitsAsError is set; neither
            // caller in this file passes that argument, so it is false for them.
            Boolean bResult = true;

            // All definition lookups and the trial build below go through this object, not through
            // this instance's own dictionaries.
            IFactoryParameter pv = getFactoryParameterObject();

            dictParsedPCValues = new Dictionary<int, decimal>();
            missingParameter = new List<int>();
            // Both versions are passed through GetParsedVersion with 3, as every other entry point
            // in this file does, before being used as dictionary keys.
            oSourceConfigVersion = GetParsedVersion(oSourceConfigVersion.ToString(), 3);
            oTargetConfigVersion = GetParsedVersion(oTargetConfigVersion.ToString(), 3);

            lstErrors = new List<string>();

            ShowAndLogDebugMessage("-----------------------------------------------");
            ShowAndLogDebugMessage("DynamicMotion Factory Parameter Import: " + oSourceConfigVersion.ToString() + " into: " + oTargetConfigVersion.ToString());
            ShowAndLogDebugMessage("-----------------------------------------------");

            // Check if parameter set specific for version is known
            if (!pv.ParameterSetDefinitionsDict.ContainsKey(oSourceConfigVersion))
            {
                // An unknown source version stops the conversion before any value is collected.
                lstErrors.Add("Unknown Config version (source): " + oSourceConfigVersion.ToString());
                ShowAndLogDebugMessage("Unknown Config version (source): " + oSourceConfigVersion.ToString());
                ShowAndLogDebugMessage("-----------------------------------------------");
                return false;
            }

            // The target version is checked separately, so a known source with an unknown target
            // still fails here.
            if (!pv.ParameterSetDefinitionsDict.ContainsKey(oTargetConfigVersion))
            {
                lstErrors.Add("Unknown Config version (target): " + oTargetConfigVersion.ToString());
                ShowAndLogDebugMessage("Unknown Config version (target): " + oTargetConfigVersion.ToString());
                ShowAndLogDebugMessage("-----------------------------------------------");
                return false;
            }

            // Source definitions are used only to test whether an ID existed in the source
            // version; the values themselves come from dictSourcePCValues.
            Dictionary<int, SParameterDefinition> dictSource = pv.ParameterSetDefinitionsDict[oSourceConfigVersion];
            Dictionary<int, SParameterDefinition> dictTarget = pv.ParameterSetDefinitionsDict[oTargetConfigVersion];
            // Values are collected here first and exposed through dictParsedPCValues only after
            // the trial build succeeds.
            Dictionary<int, decimal> tempParsedPCValues = new Dictionary<int, decimal>();

            // Iterates the target definitions, so the output contains exactly the target's PC
            // parameters. Source IDs that the target lacks are dropped silently.
            foreach (KeyValuePair<Int32, SParameterDefinition> kvpTargetVpair in dictTarget)
            {
                decimal dOutputValue = new decimal();

                // Only PC parameters are converted. Firmware-only parameters are left to the image
                // build and are only logged.
                if (kvpTargetVpair.Value.ParamClassificationEn == EParameterClassification.PC_PARAMETER)
                {
                    // Priority order: caller-provided value, then imported source value (only when
                    // the source version defines the ID and a value was supplied for it), then the
                    // target default.
                    if (dictMissingOrMergePCParameter.ContainsKey(kvpTargetVpair.Key))
                    {
                        dOutputValue = dictMissingOrMergePCParameter[kvpTargetVpair.Key];
                        ShowAndLogDebugMessage("Use provided parameter value: " + dOutputValue.ToString() + " for ID: " + kvpTargetVpair.Key);
                    }
                    else if (dictSource.ContainsKey(kvpTargetVpair.Key) && dictSourcePCValues.ContainsKey(kvpTargetVpair.Key))
                    {
                        // Use uploaded value
                        dOutputValue = dictSourcePCValues[kvpTargetVpair.Key];
                        ShowAndLogDebugMessage("Use imported parameter value: " + dOutputValue.ToString() + " for ID: " + kvpTargetVpair.Key);
                    }
                    else if (dictTarget.ContainsKey(kvpTargetVpair.Key))
                    {
                        // Use default value
                        dOutputValue = dictTarget[kvpTargetVpair.Key].DefaultValue;
                        // Falling back to the default marks the ID as missing, so the caller can
                        // tell which values were not carried over.
                        missingParameter.Add(kvpTargetVpair.Key);
                        ShowAndLogDebugMessage("Missing parameter! Use targets default value: " + dOutputValue.ToString() + " for ID: " + kvpTargetVpair.Key);
                    }
                    else
                    {
                        // This should not happen
                        lstErrors.Add("Unknown ID: " + kvpTargetVpair.Key.ToString());
                        ShowAndLogDebugMessage("Something terribly went wrong with ID: " + kvpTargetVpair.Key);
                        ShowAndLogDebugMessage("-----------------------------------------------");
                        return false;
                    }

                    // Out-of-range values are clamped to the target limits. For example, with Min
                    // 0 and Max 100, an imported 120 becomes 100, an error line is added, and the
                    // result stays true unless limits are treated as errors.
                    if (dOutputValue < kvpTargetVpair.Value.Min)
                    {
                        dOutputValue = kvpTargetVpair.Value.Min;
                        lstErrors.Add("Value exceeded limits - set to minimum " + dOutputValue.ToString() + " for Parameter ID: " + kvpTargetVpair.Key);
                        ShowAndLogDebugMessage("Value exceeded limits - set to minimum " + dOutputValue.ToString() + " for Parameter ID: " + kvpTargetVpair.Key, EDebugLevel.INFORMATION);
                        if (bTreatExceededLimitsAsError) { bResult = false; }
                    }
                    else if (dOutputValue > kvpTargetVpair.Value.Max)
                    {
                        dOutputValue = kvpTargetVpair.Value.Max;
                        lstErrors.Add("Value exceeded limits - set to maximum " + dOutputValue.ToString() + " for Parameter ID: " + kvpTargetVpair.Key);
                        ShowAndLogDebugMessage("Value exceeded limits - set to maximum " + dOutputValue.ToString() + " for Parameter ID: " + kvpTargetVpair.Key, EDebugLevel.INFORMATION);
                        if (bTreatExceededLimitsAsError) { bResult = false; }
                    }

                    // Add would throw on a duplicate key, but each target key is visited once, so
                    // every ID is added at most once.
                    tempParsedPCValues.Add(kvpTargetVpair.Key, dOutputValue);
                }
                else
                {
                    ShowAndLogDebugMessage("Skipped FW parameter ID: " + kvpTargetVpair.Key);
                }
            }

            // The build below acts as a validation step; the produced image bytes are not returned
            // to the caller.
            ShowAndLogDebugMessage("Factory Parameter Import DynamicMotion: Image Build");
            // generate image
            if (bResult)
            {
                // Placeholder only; the Build call assigns the real image through its out
                // parameter.
                Byte[] ImageByte = new byte[0];
                List<string> lstParseErrors = new List<string>();

                // This call selects the Build overload that takes a PC value dictionary. Its parse
                // errors are appended to the conversion errors, so clamping messages and build
                // messages end up in one list.
                if (!pv.Build(oTargetConfigVersion, out ImageByte, tempParsedPCValues, out lstParseErrors))
                {
                    lstErrors.AddRange(lstParseErrors);
                    bResult = false;
                }
                else
                {
                    // Published only after a successful build, which is why failure paths leave
                    // dictParsedPCValues empty.
                    dictParsedPCValues = tempParsedPCValues;
                }

                ShowAndLogDebugMessage("Factory Parameter Import DynamicMotion and Build finished: " + bResult.ToString());
                ShowAndLogDebugMessage("-----------------------------------------------");
            }
            else
            {
                ShowAndLogDebugMessage("-----------------------------------------------");
            }

            return bResult;
        }

        /// <summary>
        /// Main parser method. Either spawns a worker thread to handle parsing, or calls ParseInternal directly on the current
        /// thread; based if the UseThreading flag is set
        /// </summary>
        public Boolean Parse(Version oConfigVersion, Byte[] btEEPROM, out List<string> lstErrors, [Optional] [DefaultParameterValue(null)] out Dictionary<int, decimal> dictParsedPCValues, Boolean includePseudoPCParameter = false)
        {
            // ParseThreading receives the same arguments, so both paths are expected to return the
            // same outputs.
            if (this.UseThreading == true)
            {
                return this.ParseThreading(oConfigVersion, btEEPROM, out lstErrors, out dictParsedPCValues, includePseudoPCParameter);
            }
            else
            {
                return this.ParseInternal(oConfigVersion, btEEPROM, out lstErrors, out dictParsedPCValues, includePseudoPCParameter);
            }
        }


        /// <summary>
        /// Here is where the real work happens
        /// </summary>
        private Boolean ParseInternal(Version oConfigVersion, Byte[] btEEPROM, out List<string> lstErrors, [Optional] [DefaultParameterValue(null)] out Dictionary<int, decimal> dictParsedPCValues, Boolean includePseudoPCParameter = false)
        {
            // Create new lists
            oPayload = new Dictionary<int, long>();
            // Resetting the shared state first means that a failed parse leaves an empty or
            // partial payload and a fresh header, not the results of an earlier image.
            dictParsedPCValues = new Dictionary<int, decimal>();
            oMFTHeader = new SEEPROMImageParsedElements();

            // The normalized version is stored in oFactoryConfigVersion even if the image is later
            // rejected.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            oFactoryConfigVersion = oConfigVersion;
            lstErrors = new List<string>();
            // A null or empty image is rejected before any byte is read.
            if (btEEPROM == null || btEEPROM.Length == 0)
            {
                lstErrors.Add("EEPROM image is null!");
                return false;
            }

            DebugSleep();
            try
            {
                // Production data is cleared for every parse and is filled again only when ID 7107
                // is reached in the payload.
                btarProductionData = new byte[0];
                // get magic number
                UInt16 wMagicNumber = ConvertByteArray2UInt16(btEEPROM, 0, 2);
                // The first two bytes of the image must equal the hardware's magic number;
                // otherwise nothing else is read.
                HardwareInfo hwinfo = GetHardwareInfo();
                if (wMagicNumber == (ushort)hwinfo.MagicNumber)
                {
                    // get Image elements

                    SEEPROMImageParsedElements oMFT = MFTHeaderDMS.ParseMFTElements(btEEPROM);
                    // The caller's version must match the one stored in the MFT exactly; a
                    // mismatch is reported with both versions.
                    if (oConfigVersion.CompareTo(oMFT.ConfigVersion) == 0)
                    {
                        // Check CRC pointer and CRC
                        Int32 iMFTCrcOffset = oMFT.PointerToMftCRC;
                        Int32 iOverallCrcOffset = oMFT.PointerToOverAllCRC;

                        // If either CRC pointer falls outside the image, an error is added and
                        // the method returns false.
                        if (CheckByteLimits(btEEPROM, iMFTCrcOffset, 2))
                        {
                            // Check MFT CRC
                            Int32 iCrcFromByteArray = ConvertByteArray2Int32(btEEPROM, iMFTCrcOffset, 2);
                            // The MFT CRC covers the image from byte 0 up to the MFT CRC pointer.
                            // A mismatch both adds an error line and throws, so the catch block
                            // below adds a second, exception-text entry.
                            UInt16 CheckCRCResult = GarroVik.Communication.Base.CB.ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, 0, iMFTCrcOffset);
                            if (CheckCRCResult != iCrcFromByteArray)
                            {
                                lstErrors.Add("Error: Mft CRC of the factory parameter image is not correct");
                                throw new System.Exception("Error: Mft CRC of the factory parameter image is not correct");
                            }

                            if (CheckByteLimits(btEEPROM, iOverallCrcOffset, 2))
                            {
                                // Check overall image CRC
                                Int32 iOverallCrcFromByteArray = ConvertByteArray2Int32(btEEPROM, iOverallCrcOffset, 2);
                                // The overall CRC starts after the two MFT CRC bytes and is
                                // bounded by the overall CRC pointer, so the header and the
                                // payload are checked separately.
                                UInt16 CheckOveralCrcResult = GarroVik.Communication.Base.CB.ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, (iMFTCrcOffset + 2), iOverallCrcOffset);

                                if (CheckOveralCrcResult != iOverallCrcFromByteArray)
                                {
                                    lstErrors.Add("Error: Overall CRC of the factory parameter image is not correct");
                                    throw new System.Exception("Error: Overall CRC of the factory parameter image is not correct");
                                }

                                // The definitions here come from ParameterSetDefinitions, not from
                                // the ParameterSetDefinitionsDict used by the conversion and
                                // production-data code.
                                SortedList<Int32, SParameterDefinition> oDefinitions = new SortedList<int, SParameterDefinition>();
                                if (ParameterSetDefinitions.ContainsKey(oConfigVersion))
                                {
                                    oDefinitions = ParameterSetDefinitions[oConfigVersion];
                                }
                                else
                                {
                                    lstErrors.Add("Config version unknown: " + oConfigVersion.ToString());
                                    return false;
                                }

                                // Extract and transfer values into payload
                                Int32 iPointerToStartOfPayload = oMFT.PointerToPayloadDataStart;
                                // iOffset is the byte offset from the payload start. Because a
                                // SortedList iterates in ascending key order, the layout assumes
                                // that elements are stored in ascending parameter ID order.
                                Int32 iOffset = 0;

                                ShowAndLogDebugMessage("-----------------------------------------------");
                                ShowAndLogDebugMessage("Factory Parameter Image (Parse)");
                                ShowAndLogDebugMessage("-----------------------------------------------");

                                // The first pass reads only raw firmware values into oPayload.
                                // Conversion happens in a second pass so that conversion functions
                                // can see every raw value.
                                foreach (var oPerPair in oDefinitions)
                                {
                                    SParameterDefinition oElem = oPerPair.Value;
                                    Int64 lValue = new Int64();

                                    DebugSleep();
                                    switch (oElem.ParameterTypeEn)
                                    {
                                        case EFWParameterType.PARAMETER:

                                            // Top-level parameters are read at a byte position
                                            // using the definition's sign flag and Bitcount.
                                            lValue = ExtractedFirmwareValue64(btEEPROM, oElem.SignedEn, iPointerToStartOfPayload + iOffset, oElem.Bitcount);

                                            // ID 7107 is also copied out as 32 raw bytes, besides
                                            // being stored as a numeric value.
                                            if (oElem.ParameterID == 7107)
                                            {
                                                //Production Data -- raw bytes
                                                btarProductionData = getProductionDataFromByte(oConfigVersion, btEEPROM, iPointerToStartOfPayload + iOffset);

                                            }

                                            // Dictionary.Add throws on a duplicate ID; the catch
                                            // block then turns that into an "Internal Exception"
                                            // error and a false result.
                                            oPayload.Add(oElem.ParameterID, lValue);
                                            ShowAndLogDebugMessage("Parsed Factory" +
                                                                    (oElem.ParamClassificationEn == EParameterClassification.FW_PARAMETER ? "   FW-" : " PCFW-") + "Parameter: " +
                                                                    oElem.TextEnglish + " | " +
                                                                    oElem.Description + " Idx:" + iOffset.ToString() + "/" + (iPointerToStartOfPayload + iOffset).ToString() +
                                                                    " S=" + oElem.Scaling.ToString() +
                                                                    " (ID: " + oElem.ParameterID.ToString() +
                                                                    " S: " + oElem.Scaling.ToString() +
                                                                    " M: " + oElem.Multiplier.ToString() +
                                                                    " S/B/O/P: " + oElem.SignedEn.ToString() + "/" + oElem.Bitcount.ToString() + "/" + oElem.Bitoffset.ToString() + "/" + oElem.NumericPrecision.ToString() + ") " +
                                                                    "FWValue: " + lValue.ToString() + " = 0x" + String.Format("{0:X2}", lValue));
                                            break;
                                        // A COMPLEX element packs child values inside its own
                                        // Bitcount. The children are read at bit positions, and
                                        // the parent occupies one slot in the offset walk.
                                        case EFWParameterType.COMPLEX:

                                            foreach (var oPerPair2 in oElem.ParameterList)
                                            {
                                                SParameterDefinition oElemT = oPerPair2.Value;
                                                Byte[] btValue = new byte[oElem.Bitcount / 8];
                                                Array.Copy(btEEPROM, iPointerToStartOfPayload + iOffset, btValue, 0, btValue.Length);
                                                // The position is passed in bits, together with the
                                                // extra true argument. For example, a payload start
                                                // of 16 and an offset of 4 give byte 20, which is
                                                // bit 160; a child Bitoffset of 3 gives bit 163.
                                                lValue = ExtractedFirmwareValue64(btEEPROM, oElemT.SignedEn, (((iPointerToStartOfPayload + iOffset) * 8) + oElemT.Bitoffset), oElemT.Bitcount, true);
                                                // Children are stored under their own IDs. The
                                                // COMPLEX parent's own ID gets no payload entry.
                                                oPayload.Add(oPerPair2.Value.ParameterID, lValue);
                                                ShowAndLogDebugMessage("Parsed Factory" +
                                                                        (oElemT.ParamClassificationEn == EParameterClassification.FW_PARAMETER ? "   FW-" : " PCFW-") + "Parameter(C): " +
                                                                        oElemT.Description + " Idx:" + iOffset.ToString() + "/" + (iPointerToStartOfPayload + iOffset).ToString() +
                                                                        " S=" + oElemT.Scaling.ToString() +
                                                                        " (ID: " + oElemT.ParameterID.ToString() +
                                                                        " S: " + oElemT.Scaling.ToString() +
                                                                        " M: " + oElemT.Multiplier.ToString() +
                                                                        " S/B/O/P: " + oElemT.SignedEn.ToString() + "/" + oElemT.Bitcount.ToString() + "/" + oElemT.Bitoffset.ToString() + "/" + oElemT.NumericPrecision.ToString() + ") " +
                                                                        "FWValue: " + lValue.ToString() + " = 0x" + String.Format("{0:X2}", lValue));
                                            }

                                            break;
                                        // Bit elements are not allowed at top level; one such
                                        // definition aborts the whole parse through the catch
                                        // block.
                                        case EFWParameterType.BITELEMENT:
                                            lstErrors.Add("Wrong parameter type: " + oElem.ParameterTypeEn.ToString() + " for PID: " + oElem.ParameterID.ToString());
                                            throw new System.Exception("Wrong parameter type: " + oElem.ParameterTypeEn.ToString());
                                    }

                                    // Advances by whole bytes from Bitcount, so 16 bits move 2
                                    // bytes and 32 bits move 4. For COMPLEX elements the parent's
                                    // Bitcount is used, not the children's.
                                    iOffset += oElem.Bitcount / 8;
                                }

                                // map payload to pc values using convert functions
                                ShowAndLogDebugMessage("--------------   PC VALUES   ------------------");

                                // Second pass: every raw value now exists in oPayload, so the
                                // indexer lookups and conversion functions below find the IDs
                                // filled in the first pass.
                                foreach (var oPerPair in oDefinitions)
                                {
                                    SParameterDefinition oElem = oPerPair.Value;

                                    decimal dPCValue = new decimal();

                                    DebugSleep();
                                    switch (oElem.ParameterTypeEn)
                                    {
                                        case EFWParameterType.PARAMETER:


                                            // Without a conversion function, the raw firmware
                                            // integer is used as the PC value directly.
                                            if (oElem.ConvertFunctionToPC == null)
                                            {
                                                // Math.Round on a decimal uses round-half-to-even,
                                                // so a value of 2.5 at precision 0 becomes 2 and 3.5
                                                // becomes 4.
                                                dPCValue = Math.Round((System.Convert.ToDecimal(oPayload[oElem.ParameterID])), oElem.NumericPrecision);
                                            }
                                            else
                                            {
                                                // Conversion functions receive the whole payload, so
                                                // a PC value may be derived from other parameters'
                                                // raw values.
                                                dPCValue = Math.Round((System.Convert.ToDecimal(oElem.ConvertFunctionToPC(oElem, oPayload))), oElem.NumericPrecision);
                                            }

                                            // Firmware-only parameters reach the PC dictionary
                                            // only when includePseudoPCParameter is set; otherwise
                                            // they are converted and logged but not returned.
                                            if ((oElem.ParamClassificationEn != EParameterClassification.FW_PARAMETER) || includePseudoPCParameter)
                                            {
                                                dictParsedPCValues.Add(oElem.ParameterID, dPCValue);
                                            }

                                            ShowAndLogDebugMessage("Parsed Factory Parameter: " +
                                                                    oElem.TextEnglish + " | " +
                                                                    oElem.Description + " (ID: " + oElem.ParameterID.ToString() + ") PCValue = " + dPCValue.ToString());
                                            break;
                                        case EFWParameterType.COMPLEX:

                                            // Each child is converted with its own function and
                                            // rounded to its own precision.
                                            foreach (var oPerPair2 in oElem.ParameterList)
                                            {
                                                SParameterDefinition oElemT = oPerPair2.Value;

                                                // For COMPLEX elements each child's conversion
                                                // function is tested and called with the whole
                                                // payload, and rounding uses each child's
                                                // precision.
                                                if (oElemT.ConvertFunctionToPC == null)
                                                {
                                                    dPCValue = Math.Round((System.Convert.ToDecimal(oPayload[oElemT.ParameterID])), oElemT.NumericPrecision);
                                                }
                                                else
                                                {
                                                    dPCValue = Math.Round((System.Convert.ToDecimal(oElemT.ConvertFunctionToPC(oElemT, oPayload))), oElemT.NumericPrecision);
                                                }

                                                // Inclusion depends on the parent's classification,
                                                // not the child's, so every child of a firmware-only
                                                // parent is either kept or dropped together.
                                                if ((oElem.ParamClassificationEn != EParameterClassification.FW_PARAMETER) || includePseudoPCParameter)
                                                {
                                                    dictParsedPCValues.Add(oPerPair2.Value.ParameterID, dPCValue);
                                                }

                                                ShowAndLogDebugMessage("Parsed Factory Parameter: " +
                                                                        oElemT.Description + " (ID: " + oElemT.ParameterID.ToString() + ") PCValue = " + dPCValue.ToString());
                                            }


                                            break;

                                    }

                                }

                                ShowAndLogDebugMessage("-----------------------------------------------");

                            }
                            else
                            {
                                // Reached when the overall CRC pointer fails CheckByteLimits; the
                                // MFT CRC has already passed at this point.
                                lstErrors.Add("Error: Overall CRC pointer of the factory parameter image is out of range");
                                return false;
                            }

                        }
                        else
                        {
                            // Reached when the MFT CRC pointer fails CheckByteLimits, before any
                            // CRC is computed.
                            lstErrors.Add("Error: Mft CRC pointer of the factory parameter image is out of range");
                            return false;
                        }
                        // This is only reached when the config version matches and both CRC
                        // pointers lie within the image.
                        oMFTHeader = oMFT;

                    }
                    else
                    {
                        // A version mismatch leaves oMFTHeader as the fresh empty header set at
                        // the start.
                        lstErrors.Add("Error: Incompatible firmware/Config version in MFT: " + oMFT.ConfigVersion.ToString() + " ( Reported version: " + oConfigVersion.ToString() + ")");
                        return false;
                    }
                }
                else
                {
                    // The magic number check is the first content check, so a foreign image fails
                    // here without any CRC work.
                    lstErrors.Add("Error: Invalid Magic number");
                    return false;
                }

            }
            catch (Exception e)
            {
                // Every exception raised inside the try block ends here, including the deliberate
                // CRC and bit-element throws, so the method itself never throws for bad image
                // content.
                lstErrors.Add("Internal Exception: " + e.ToString());
                return false;
            }

            // True only after the magic number, version, both CRCs and both passes over the
            // payload have succeeded.
            return true;
        }        

        /// <summary>
        /// Merges PC and firmware values into the payload from the last Parse, then encodes it with
        /// the byte-array Build. If GetPayloadData succeeds, its error list is replaced by the one
        /// from that Build.
        /// </summary>
        public Boolean Build(Version oConfigVersion, out Byte[] btEEPROMImage, Dictionary<int, decimal> dictMergePCParameter,
                             Dictionary<int, long> dictMergeFWParameter, out List<string> lstErrors)
        {

            byte[] oPayloadData = new byte[0];
            btEEPROMImage = new byte[0];

            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

            // The conditional expression stops at the first failure, and the image stays empty if
            // GetPayloadData returns false.
            return GetPayloadData(oConfigVersion, oPayload, dictMergePCParameter, dictMergeFWParameter, out oPayloadData, out lstErrors) == false ?
                    false : this.Build(oConfigVersion, out btEEPROMImage, oPayloadData, out lstErrors);
        }

        /// <summary>
        /// Same as the overload above, but merges firmware values only.
        /// </summary>
        public Boolean Build(Version oConfigVersion, out Byte[] btEEPROMImage, Dictionary<int, long> dictMergeFWParameter, out List<string> lstErrors)
        {

            byte[] oPayloadData = new byte[0];
            btEEPROMImage = new byte[0];

            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

            return GetPayloadData(oConfigVersion, oPayload, new Dictionary<int, decimal>(), dictMergeFWParameter, out oPayloadData, out lstErrors) == false ?
                    false : this.Build(oConfigVersion, out btEEPROMImage, oPayloadData, out lstErrors);
        }

        /// <summary>
        /// Holds the 32 production bytes of the last parse that reached ID 7107, and an empty array
        /// after a parse that did not reach it.
        /// </summary>
        public byte[] PData { get => btarProductionData; }

        /// <summary>
        /// Always returns a 32-byte buffer, and copies image bytes into it only when the version
        /// and ID 7107 are defined. The local array shadows the field of the same name; the caller
        /// assigns the result to the field.
        /// </summary>
        private byte[] getProductionDataFromByte(Version oConfigVersion, Byte[] btEEPROM, Int32 iOffset)
        {
            //Production Data -- raw bytes
            byte[] btarProductionData = new byte[32];
            // Any copy failure, for example when the image ends before offset + 32, is swallowed.
            // Array.Copy checks the range before copying, so the buffer is returned unchanged.
            try
            {
                if (this.ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) &&
                    this.ParameterSetDefinitionsDict[oConfigVersion].ContainsKey(7107)
                   )
                {
                    Array.Copy(btEEPROM, iOffset, btarProductionData, 0, 32);

                }
            }
            catch (Exception)
            {
            }

            return btarProductionData;
        }

        #endregion

        #region IFactoryParameterBuild

        /// <summary>
        /// Takes firmware values as raw byte arrays, decodes each with its definition's sign and
        /// Bitcount (top level first, then COMPLEX children), and then merges them into the last
        /// parsed payload like the other Build overloads.
        /// </summary>
        public Boolean Build(Version oConfigVersion, ref Byte[] btEEPROMImage, Dictionary<Int32, Byte[]> dictMergeFWParameter, out List<string> lstErrors)
        {
            // Collects decoded values keyed by ID, which then act as the firmware merge set for
            // GetPayloadData.
            Dictionary<int, long> tempFirmwareOnlyParm = new Dictionary<int, long>();
            byte[] oPayloadData = new byte[0];
            // The version is normalized before the ParameterSetDefinitions lookup, matching
            // ParseInternal.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            lstErrors = new List<string>();

            if (ParameterSetDefinitions.ContainsKey(oConfigVersion))
            {

                SortedList<Int32, SParameterDefinition> oDefinitions = ParameterSetDefinitions[oConfigVersion];

                // Find base elements (first and/or create a tempfirmware-only (-pc) dictionary that can be merged later
                foreach (KeyValuePair<Int32, byte[]> kvPair in dictMergeFWParameter)
                {

                    // A top-level ID is decoded from the start of its byte array.
                    if (oDefinitions.ContainsKey(kvPair.Key))
                    {
                        SParameterDefinition oElem = oDefinitions[kvPair.Key];
                        // Firmware values are read from the byte arrays in
                        // dictMergeFWParameter using each definition's sign and Bitcount.
                        tempFirmwareOnlyParm.Add(kvPair.Key, ExtractedFirmwareValue64(kvPair.Value, oElem.SignedEn, 0, oElem.Bitcount));
                    }
                    else
                    {
                        // Searches COMPLEX children for an ID that is not top level. The error
                        // fires only when no composite parent holds the ID.
                        foreach (KeyValuePair<Int32, SParameterDefinition> kvElem in oDefinitions)
                        {

                            // Only COMPLEX definitions have a ParameterList; the others are
                            // skipped in the child search.
                            if (kvElem.Value.ParameterList != null)
                            {
                                SortedList<Int32, SParameterDefinition> slParameterList = kvElem.Value.ParameterList;

                                if (slParameterList.ContainsKey(kvPair.Key))
                                {
                                    SParameterDefinition oChild = slParameterList[kvPair.Key];
                                    // A child ID is decoded from the start of its own byte array,
                                    // using the child's sign and Bitcount rather than the
                                    // parent's.
                                    tempFirmwareOnlyParm.Add(kvPair.Key, ExtractedFirmwareValue64(kvPair.Value, oChild.SignedEn, 0, oChild.Bitcount));
                                }
                                else if (!oDefinitions.Values.Any(d => d.ParameterList != null && d.ParameterList.ContainsKey(kvPair.Key)))
                                {
                                    lstErrors.Add("Parameter ID is unknown: " + kvPair.Key);
                                    return false;
                                }
                            }
                        }
                    }

                }

                // Create Payload
                return GetPayloadData(oConfigVersion, oPayload, new Dictionary<int, decimal>(), tempFirmwareOnlyParm, out oPayloadData, out lstErrors) == false ?
                            false : this.Build(oConfigVersion, out btEEPROMImage, oPayloadData, out lstErrors);
            }
            else
            {
                // An unknown version fails before any byte array is decoded.
                lstErrors.Add("Config version unknown: " + oConfigVersion.ToString());
                return false;
            }
        }

        /// <summary>
        /// Builds an image from PC values. By default it starts a new payload and requires a
        /// complete parameter set. With bMergeUploadedImage it merges into the last parsed payload
        /// and skips the completeness check.
        /// </summary>
        public Boolean Build(Version oConfigVersion, out Byte[] btEEPROMImage, Dictionary<int, decimal> dictMergePCParameter, out List<string> lstErrors, Boolean bMergeUploadedImage = false)
        {

            // GetPayloadData fills this through its out parameter.
            byte[] oPayloadData = new byte[0]; // Calculated later on
            btEEPROMImage = new byte[0];

            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

            // Start with clean setup, when uploaded data is not explicitly declared to be merged in
            if (!bMergeUploadedImage)
            {
                // Clearing the shared payload affects later merge-builds as well: they start from
                // this new payload, not from the last parsed image.
                oPayload = new Dictionary<int, long>();

                // Check if a full set of PC parameters is present for a clean setup, when uploaded data is not explicitly declared to be merged in
                if (!this.CheckParameterStructure(oConfigVersion, dictMergePCParameter, out lstErrors))
                {
                    // lstErrors already holds the structure errors from CheckParameterStructure
                    // when this returns.
                    return false;
                }
            }

            // Create Payload
            return GetPayloadData(oConfigVersion, oPayload, dictMergePCParameter, new Dictionary<int, long>(), out oPayloadData, out lstErrors) == false ?
                                    false : this.Build(oConfigVersion, out btEEPROMImage, oPayloadData, out lstErrors);
        }

        #endregion
        #endregion       
    }


}
