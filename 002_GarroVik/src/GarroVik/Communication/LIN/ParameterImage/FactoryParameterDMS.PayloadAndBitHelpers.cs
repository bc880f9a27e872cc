using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        #region Vars

        //-------------------------------------------------------------------------------
        // Factory
        //-------------------------------------------------------------------------------

        #endregion

        /// <summary>
        /// Builds the payload data based on a version (V1.0.0 or V1.0.1) and 
        /// a given configuration passed over in the payload dictionary (Parameter PID vs. converted PC Value
        /// to EEprom/FW values.
        /// </summary>
        /// <param name="oConfigVersion"></param>
        /// <param name="dictPayload"></param>
        /// <returns></returns>     

        private bool GetPayloadDataInternal(Version oConfigVersion, Dictionary<int, long> dictPayload, Dictionary<int,decimal> dictMergePCParameter, Dictionary<int, long> dictMergeFWParameter, out byte[] payload, out List<string> lstErrors, SParameterDefinition oComplexParameter = new SParameterDefinition(), SortedList<int, SParameterDefinition> slComplexParameterElements = null)
        {
            // Each top-level parameter or complex container adds one byte chunk here; the chunks
            // are joined into payload only after every entry has been processed, so any failure
            // leaves payload empty.
            List<byte[]> lstPayload = new List<byte[]>();
            lstErrors = new List<string>();
            DebugSleep();
            try
            {
                // no data acquired
                btarProductionData = Array.Empty<byte>();
                // Payload starts empty so that the early returns and the catch path hand back a
                // zero-length array rather than a partial image.
                payload = new byte[0];

                // Treat V1, V1.0, V1.0.0 etc. all like V1.0.0
                oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

                // The recalculation runs unless both a complex parameter and its element list are
                // given; in the complex case the values stored in the shared field by the earlier
                // top-level run are used instead.
                if (oComplexParameter.ParameterID <= 0 || slComplexParameterElements == null)
                {
                    // The field is replaced on each top-level run; the PC values derived here are
                    // read later by the FW conversions in both build branches below.
                    this._GetPayloadDataInternal_dictReCalculatedPCValues = new Dictionary<int, decimal>();
                    if (this.ParameterSetDefinitions.ContainsKey(oConfigVersion))
                    {
                        // Stored in a field so that the build loop below can walk the version's
                        // parameter set in its key order.
                        this._GetPayloadDataInternal_slParameterSet = this.ParameterSetDefinitions[oConfigVersion];

                        if (this.ParameterBaseFWCalculation.ContainsKey(oConfigVersion))
                        {
                            // Each listed ID gets at most one PC value; Dictionary.Add throws on a
                            // duplicate ID, which ends in the outer catch and fails the build.
                            foreach (int fw in this.ParameterBaseFWCalculation[oConfigVersion])
                            {
                                ShowAndLogDebugMessage("GetPayloadData: Iterate " + fw.ToString(), EDebugLevel.VERBOSE);
                                DebugSleep();
                                // A PC value supplied by the caller wins outright and is stored
                                // unchanged.
                                if (dictMergePCParameter?.ContainsKey(fw) == true)
                                {
                                    this._GetPayloadDataInternal_dictReCalculatedPCValues.Add(fw, dictMergePCParameter[fw]);
                                }
                                else if (this.ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) && this.ParameterSetDefinitionsDict[oConfigVersion].ContainsKey(fw))
                                {
                                    SParameterDefinition param = this.ParameterSetDefinitionsDict[oConfigVersion][fw];
                                    // The FW value is taken from the merged FW values first, then
                                    // from the payload, and is 0 when neither holds the ID.
                                    long value = 0;
                                    if (dictMergeFWParameter?.ContainsKey(fw) == true)
                                    {
                                        value = dictMergeFWParameter[fw];
                                    }
                                    else if (dictPayload?.ContainsKey(fw) == true)
                                    {
                                        value = dictPayload[fw];
                                    }
                                    // Without a ToPC conversion the raw FW value is stored as the
                                    // PC value, e.g. FW 250 becomes 250m.
                                    if (param.ConvertFunctionToPC == null)
                                    {
                                        this._GetPayloadDataInternal_dictReCalculatedPCValues.Add(fw, Convert.ToDecimal(value));
                                    }
                                    else
                                    {
                                        // With a conversion but a null or empty payload, nothing
                                        // is stored for this ID, so later lookups for it fall
                                        // through to the other value sources.
                                        if (dictPayload?.Count > 0)
                                        {
                                            // The conversion sees the whole payload with the
                                            // merged FW values laid over it, since it may derive
                                            // this ID from several raw values; this overlay is
                                            // rebuilt for every ID.
                                            Dictionary<int, long> _dictPayload = new Dictionary<int, long>();
                                            foreach (KeyValuePair<int, long> kvpEntry in dictPayload)
                                            {
                                                if (dictMergeFWParameter?.ContainsKey(kvpEntry.Key) == true)
                                                {
                                                    _dictPayload.Add(kvpEntry.Key, dictMergeFWParameter[kvpEntry.Key]);
                                                }
                                                else
                                                {
                                                    _dictPayload.Add(kvpEntry.Key, kvpEntry.Value);
                                                }
                                            }
                                            this._GetPayloadDataInternal_dictReCalculatedPCValues.Add(fw, Convert.ToDecimal(param.ConvertFunctionToPC(param, _dictPayload)));
                                        }
                                    }
                                }

                            }
                        }
                    }
                    else
                    {
                        // Only an unknown version fails here; a known version with no base FW
                        // calculation list just leaves the recalculated map empty.
                        lstErrors.Add("Config version unknown " + oConfigVersion.ToString());
                        return false;
                    }
                }
                // The top-level build runs only when neither a complex parameter nor an element
                // list is given.
                if (oComplexParameter.ParameterID <= 0 && slComplexParameterElements == null)
                {
                    ShowAndLogDebugMessage("-----------------------------------------------", EDebugLevel.VERBOSE);
                    ShowAndLogDebugMessage("Factory Parameter Image (Build)", EDebugLevel.VERBOSE);
                    ShowAndLogDebugMessage("-----------------------------------------------", EDebugLevel.VERBOSE);

                    // Entries are emitted in the parameter set's key order and each takes its own
                    // byte-padded chunk; Bitoffset is only logged on this path and is not used to
                    // place the bits.
                    foreach (KeyValuePair<int, SParameterDefinition> paramSet in this._GetPayloadDataInternal_slParameterSet)
                    {
                        SParameterDefinition param = paramSet.Value;
                        decimal tempPCValue = decimal.Zero;
                        long tempFWValue = 0;
                        DebugSleep();
                        if (param.ParameterTypeEn == EFWParameterType.COMPLEX)
                        {
                            byte[] bComplexParameter = Array.Empty<byte>();
                            // The entry and its ParameterList go to GetPayloadData and the
                            // resulting bytes are appended as one chunk. The out argument replaces
                            // lstErrors with the nested call's list, and a failed nested call ends
                            // this build with false.
                            if(this.GetPayloadData(oConfigVersion, dictPayload, dictMergePCParameter, dictMergeFWParameter, out bComplexParameter, out lstErrors, param, param.ParameterList))
                            {
                                lstPayload.Add(bComplexParameter);
                            }
                            else
                            {
                                return false;
                            }
                            
                        }

                        else if (param.ParameterTypeEn == EFWParameterType.PARAMETER)
                        {
                            // Value sources for a PARAMETER, in priority order: caller PC value,
                            // then recalculated PC value (both converted to FW), then merged FW
                            // value, then payload FW value, then a computed FW_PARAMETER, and
                            // otherwise 0 with a warning.
                            if(dictMergePCParameter?.ContainsKey(param.ParameterID) == true || this._GetPayloadDataInternal_dictReCalculatedPCValues?.ContainsKey(param.ParameterID) == true)
                            {
                                if(dictMergePCParameter?.ContainsKey(param.ParameterID) == true)
                                {
                                    tempPCValue = dictMergePCParameter[param.ParameterID];
                                }
                                else if (this._GetPayloadDataInternal_dictReCalculatedPCValues.ContainsKey(param.ParameterID))
                                {
                                    tempPCValue = this._GetPayloadDataInternal_dictReCalculatedPCValues[param.ParameterID];
                                }
                                if (param.ConvertFunctionToFW == null)
                                {
                                    // Convert.ToInt64 on a decimal rounds to nearest with ties to
                                    // even, e.g. 2.5 gives 2 and 3.5 gives 4.
                                    tempFWValue = Convert.ToInt64(tempPCValue);
                                }
                                else
                                {
                                    // The conversion receives the recalculated PC map so that it
                                    // can depend on other parameters' values.
                                    tempFWValue = Convert.ToInt64(param.ConvertFunctionToFW(param, tempPCValue, this._GetPayloadDataInternal_dictReCalculatedPCValues));
                                }
                                ShowAndLogDebugMessage("Factory Parameter: " + param.TextEnglish
                                                        + " | " + param.Description
                                                        + " (ID: " + param.ParameterID.ToString()
                                                        + " S: " + param.Scaling.ToString()
                                                        + " M: " + param.Multiplier.ToString()
                                                        + " S/B/O/P: " + param.SignedEn.ToString() + "/" + param.Bitcount.ToString() + "/" + param.Bitoffset.ToString() + "/" + param.NumericPrecision.ToString()
                                                        + ") PCValue: " + tempPCValue.ToString() + " -> " + tempFWValue.ToString() + " = 0x" + String.Format("{0:X2}", tempFWValue), EDebugLevel.VERBOSE);
                            }
                            else if(dictMergeFWParameter?.ContainsKey(param.ParameterID) == true)
                            {
                                tempFWValue = dictMergeFWParameter[param.ParameterID];
                                ShowAndLogDebugMessage("Factory Parameter: " + param.TextEnglish
                                        + " | " + param.Description
                                        + " (ID: " + param.ParameterID.ToString()
                                        + " S: " + param.Scaling.ToString()
                                        + " M: " + param.Multiplier.ToString()
                                        + " S/B/O/P: " + param.SignedEn.ToString() + "/" + param.Bitcount.ToString() + "/" + param.Bitoffset.ToString() + "/" + param.NumericPrecision.ToString()
                                        + ") Merge FWValue: " + " -> " + tempFWValue.ToString() + " = 0x" + String.Format("{0:X2}", tempFWValue), EDebugLevel.VERBOSE);
                            }
                            else if (dictPayload?.ContainsKey(param.ParameterID) == true)
                            {
                                tempFWValue = dictPayload[param.ParameterID];
                                ShowAndLogDebugMessage("Factory Parameter: " + param.TextEnglish
                                + " | " + param.Description
                                + " (ID: " + param.ParameterID.ToString()
                                + " S: " + param.Scaling.ToString()
                                + " M: " + param.Multiplier.ToString()
                                + " S/B/O/P: " + param.SignedEn.ToString() + "/" + param.Bitcount.ToString() + "/" + param.Bitoffset.ToString() + "/" + param.NumericPrecision.ToString()
                                + ") Payload FWValue: " + " -> " + tempFWValue.ToString() + " = 0x" + String.Format("{0:X2}", tempFWValue), EDebugLevel.VERBOSE);
                            }
                            else if(param.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
                            {

                                // On this branch tempPCValue is still zero, so the FW value comes
                                // from the formula alone, and is 0 without one; the formula
                                // receives the caller's PC map, which can be null here.
                                if(param.ConvertFunctionToFW == null)
                                {
                                    tempFWValue = Convert.ToInt64(tempPCValue);
                                    ShowAndLogDebugMessage("Factory Parameter: " + param.TextEnglish
                                            + " | " + param.Description
                                            + " (ID: " + param.ParameterID.ToString() + " - no formula detected - ", EDebugLevel.VERBOSE);
                                }
                                else
                                {
                                tempFWValue = Convert.ToInt64(param.ConvertFunctionToFW(param, tempPCValue, dictMergePCParameter));
                                }
                                ShowAndLogDebugMessage("Factory Parameter: " + param.TextEnglish
                                        + " | " + param.Description
                                        + " (ID: " + param.ParameterID.ToString()
                                        + " S: " + param.Scaling.ToString()
                                        + " M: " + param.Multiplier.ToString()
                                        + " S/B/O/P: " + param.SignedEn.ToString() + "/" + param.Bitcount.ToString() + "/" + param.Bitoffset.ToString() + "/" + param.NumericPrecision.ToString()
                                        + ") Calculated FWValue: " + " -> " + tempFWValue.ToString() + " = 0x" + String.Format("{0:X2}", tempFWValue), EDebugLevel.VERBOSE);
                            }
                            else
                                {
                                tempFWValue = 0;

                                    ShowAndLogDebugMessage("Factory Parameter: " + param.TextEnglish
                                    + " | " + param.Description
                                    + " (ID: " + param.ParameterID.ToString()
                                    + " S: " + param.Scaling.ToString()
                                    + " M: " + param.Multiplier.ToString()
                                    + " S/B/O/P: " + param.SignedEn.ToString() + "/" + param.Bitcount.ToString() + "/" + param.Bitoffset.ToString() + "/" + param.NumericPrecision.ToString()
                                    + ") Something wrong: " + " -> " + tempFWValue.ToString() + " = 0x" + String.Format("{0:X2}", tempFWValue), EDebugLevel.WARNING);
                            }

                            // The array holds exactly Bitcount bits, so only the value's low
                            // Bitcount bits are written when it is inserted below.
                            BitArray bitarFWValue = new BitArray(param.Bitcount);
                            BitArray bitarTmp;
                            // Gets a value only for negative input on an unsigned parameter and
                            // stays 0 otherwise; it is used just for the range check.
                            uint tempUFWValue = 0;
                            // For an unsigned parameter, a negative FW value is checked as its low
                            // 32 bits read as unsigned, e.g. -1 becomes 0xFFFFFFFF (4294967295),
                            // which fits only a 32-bit field; passing the negative value itself
                            // would make IsValueFittingBitcount throw.
                            if (tempFWValue < 0)
                            {
                                if (param.SignedEn == ESigned.UNSIGNED)
                                {
                                    tempUFWValue = ConvertInt32ToUInt32((int)(tempFWValue & uint.MaxValue));
                                }
                            }
                            // Fields wider than 32 bits are always rejected. A signed 8-bit field
                            // accepts -128..127 and an unsigned one 0..255; -1 in a signed 8-bit
                            // field is written as 0xFF from the two's-complement bytes of the
                            // long.
                            if (param.Bitcount <= 32 && ((param.SignedEn == ESigned.SIGNED && IsValueFittingBitcount(tempFWValue, param.Bitcount, param.SignedEn, out _, out _)) || (param.SignedEn == ESigned.UNSIGNED && IsValueFittingBitcount(tempFWValue < 0 ? tempUFWValue : tempFWValue, param.Bitcount, param.SignedEn, out _, out _))))
                            {
                                // Insertion uses the original long; its low 32 bits match
                                // tempUFWValue, so the unsigned case writes the same bit pattern
                                // that was range-checked.
                                bitarTmp = this.InsertIntValueIntoBitArray(tempFWValue, bitarFWValue);
                                lstPayload.Add(this.ConvertBitArray2ByteArray(bitarTmp));
                            }
                            else
                            {
                                lstErrors.Add("Parameter value not fitting for PID: " + param.ParameterID.ToString() + " FW value = " + tempFWValue.ToString());
                                // Thrown so that the catch below returns false with an empty
                                // payload and adds a second error entry holding the exception
                                // text.
                                throw new Exception("Parameter value not fitting for PID: " + param.ParameterID.ToString());
                            }
                        }
                        else
                        {
                            // Only COMPLEX and PARAMETER may appear at the top level; any other
                            // type aborts the whole build.
                            lstErrors.Add("Wrong parameter type: " + param.ParameterTypeEn.ToString() + " for PID: " + param.ParameterID.ToString());
                            throw new Exception("Wrong parameter type: " + param.ParameterTypeEn.ToString() + " for PID: " + param.ParameterID.ToString());
                        }
                    }
                    ShowAndLogDebugMessage("-----------------------------------------------", EDebugLevel.VERBOSE);
                }
                else
                {
                    // Complex build: each element is written into one container of the complex
                    // parameter's Bitcount bits at its own Bitoffset, and the container becomes a
                    // single chunk.
                    BitArray baContainer = new BitArray(oComplexParameter.Bitcount);
                    foreach (KeyValuePair<int, SParameterDefinition> kvpComplexElement in slComplexParameterElements)
                    {
                        SParameterDefinition complexParamElement = kvpComplexElement.Value;
                        // Each element gets a bit array of its own Bitcount, which is filled from
                        // its FW value and then merged into the container.
                        BitArray baComplexParamElement = new BitArray(kvpComplexElement.Value.Bitcount);
                        decimal tempPCValue = decimal.Zero;
                        long tempFWValue = 0;
                        DebugSleep();
                        // Only BITELEMENT children are allowed. The value sources follow the same
                        // priority as the top-level PARAMETER path, but no range check is made
                        // here.
                        if (complexParamElement.ParameterTypeEn == EFWParameterType.BITELEMENT)
                        {
                            if(dictMergePCParameter?.ContainsKey(complexParamElement.ParameterID) == true || this._GetPayloadDataInternal_dictReCalculatedPCValues?.ContainsKey(complexParamElement.ParameterID) == true)
                            {
                                if (dictMergePCParameter?.ContainsKey(complexParamElement.ParameterID) == true)
                                {
                                    tempPCValue = dictMergePCParameter[complexParamElement.ParameterID];
                                }
                                else if(_GetPayloadDataInternal_dictReCalculatedPCValues.ContainsKey(complexParamElement.ParameterID))
                                {
                                    tempPCValue = _GetPayloadDataInternal_dictReCalculatedPCValues[complexParamElement.ParameterID];
                                }
                                if (complexParamElement.ConvertFunctionToFW == null)
                                {
                                    tempFWValue = Convert.ToInt64(tempPCValue);
                                }
                                else
                                {
                                    tempFWValue = Convert.ToInt64(complexParamElement.ConvertFunctionToFW(complexParamElement, tempPCValue, _GetPayloadDataInternal_dictReCalculatedPCValues));
                                }
                            }
                            else if (dictMergeFWParameter?.ContainsKey(complexParamElement.ParameterID) == true)
                            {
                                tempFWValue = dictMergeFWParameter[complexParamElement.ParameterID];
                            }
                            else if (dictPayload?.ContainsKey(complexParamElement.ParameterID) == true)
                            {
                                tempFWValue = dictPayload[complexParamElement.ParameterID];
                            }
                            else if (complexParamElement.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
                            {
                                if (complexParamElement.ConvertFunctionToFW == null)
                                {
                                    tempFWValue = Convert.ToInt64(tempPCValue);
                                    ShowAndLogDebugMessage("Factory Parameter: " + complexParamElement.TextEnglish
                                            + " | " + complexParamElement.Description
                                            + " (ID: " + complexParamElement.ParameterID.ToString() + " - not formula detected - ", EDebugLevel.WARNING);
                                }
                                else
                                {
                                    tempFWValue = Convert.ToInt64(complexParamElement.ConvertFunctionToFW(complexParamElement, tempPCValue, dictMergePCParameter));
                                }
                            }
                            else
                            {
                                // An element with no value source is 0, so its bits stay cleared
                                // in the container.
                                tempFWValue = 0;
                            }
                            ShowAndLogDebugMessage("Factory Parameter: " + complexParamElement.TextEnglish
                                        + " | " + complexParamElement.Description
                                        + " (ID: " + complexParamElement.ParameterID.ToString()
                                        + " S: " + complexParamElement.Scaling.ToString()
                                        + " M: " + complexParamElement.Multiplier.ToString()
                                        + " S/B/O/P: " + complexParamElement.SignedEn.ToString() + "/" + complexParamElement.Bitcount.ToString() + "/" + complexParamElement.Bitoffset.ToString() + "/" + complexParamElement.NumericPrecision.ToString()
                                        + ") PCValue: " + tempPCValue.ToString() + " -> " + tempFWValue.ToString() + " = 0x" + String.Format("{0:X2}", tempFWValue), EDebugLevel.VERBOSE);
                        }
                        else
                        {
                            lstErrors.Add("Wrong parameter type: " + complexParamElement.ParameterTypeEn.ToString() + " for PID: " + complexParamElement.ParameterID.ToString());
                            throw new Exception("Wrong parameter type: " + complexParamElement.ParameterTypeEn.ToString() + " for PID: " + complexParamElement.ParameterID.ToString());
                        }
                        // The value keeps only its low Bitcount bits; e.g. a 3-bit element at
                        // Bitoffset 5 with value 6 (binary 110) sets container bits 6 and 7, which
                        // gives byte 0xC0.
                        baComplexParamElement = this.InsertIntValueIntoBitArray(tempFWValue, baComplexParamElement);
                        // If Bitoffset plus the element's Bitcount exceeds the container size,
                        // BitArray.Set throws ArgumentOutOfRangeException and the build fails
                        // through the catch.
                        InsertBitArrayIntoContainer(ref baContainer, baComplexParamElement, kvpComplexElement.Value.Bitoffset);
                    }
                    lstPayload.Add(ConvertBitArray2ByteArray(baContainer));
                }
                // Reached only when every entry succeeded; the chunks are passed in the order they
                // were added.
                payload = MFTHeaderDMS.ConvertListOfByteArraysToByteArray(lstPayload);
            }
            catch (Exception ex)
            {
                lstErrors.Add("Internal Exception: " + ex.ToString());
                payload = new byte[0];
                return false;
            }
            return true;
        }

        /// <summary>
        /// This method converts an integer (with negative values) to an uint (only exception so far is -1!)
        /// </summary>
        /// <param name="i"></param>
        /// <returns></returns>
        public static uint ConvertInt32ToUInt32(int i)
        {
            // unchecked reinterprets the bit pattern without an overflow check, e.g. -1 becomes
            // 4294967295 and -2 becomes 4294967294; non-negative values are unchanged.
            return unchecked((uint)i);
        }

        public static Version GetParsedVersion(string strVersion, int intCount)
        {
            try
            {
                string[] _strVersion = strVersion.Split('.');
                // Version needs at least two parts, hence the lower clamp; four is its maximum.
                if (intCount <= 1)
                {
                    intCount = 2;
                }
                if (intCount > 4)
                {
                    intCount = 4;
                }
                String[] _strSVersion = new String[intCount];
                for (int i = 0; i < intCount; i++)
                {
                    if (_strVersion.Length - 1 >= i)
                    {
                        try
                        {
                            // The parsed number is discarded; the call only tests whether the part
                            // is an integer, and the original text is kept, so "07" stays "07" and
                            // Version reads it as 7.
                            Convert.ToInt32(_strVersion[i]);
                            _strSVersion[i] = _strVersion[i];
                        }
                        catch (Exception)
                        {
                            _strSVersion[i] = 0.ToString();
                        }
                    }
                    else
                    {
                        _strSVersion[i] = 0.ToString();
                    }
                }
                return new Version(string.Join(".", _strSVersion));
            }
            catch (Exception)
            {

                return new Version(0, 0, 0, 0);
            }
        }

        #region GetMFTHeaderConfigVersion
        /// <summary>
        /// Reports the config version only for a valid image: the first two bytes must equal the
        /// hardware magic number and the stored MFT CRC must match the computed CRC16. Otherwise it
        /// returns false and oConfigRev stays 0.0.0.
        /// </summary>
        public bool GetMFTHeaderConfigVersion(byte[] btEEPROM, out Version oConfigRev)
        {
            bool bResult = false;
            oConfigRev = new Version(0, 0, 0);
            try
            {
                // Byte 0 lands in the low position on a little-endian host, e.g. bytes 0x34 0x12
                // read as 0x1234; an image shorter than two bytes throws here and yields false.
                UInt16 ui16sltEEPROMMagicStr = ConvertByteArray2UInt16(btEEPROM, 0, 2, false);


                HardwareInfo oHWInfo = GetHardwareInfo();

                if (ui16sltEEPROMMagicStr == (int)oHWInfo.MagicNumber)
                {
                    SEEPROMImageParsedElements oEEPROMImageParsedElements = MFTHeaderDMS.ParseMFTElements(btEEPROM);
                    // Check the CRC
                    Int32 intStartPointer = oEEPROMImageParsedElements.PointerToMftCRC;
                    // The stored CRC is the two bytes at PointerToMftCRC; a pointer past the end
                    // of the image gives false instead of an exception.
                    if (CheckByteLimits(btEEPROM, intStartPointer, 2))
                    {
                        // The two bytes are placed in a zeroed four-byte buffer, so the result is
                        // 0..65535 and never negative.
                        Int32 ui16MFTCRC16 = ConvertByteArray2Int32(btEEPROM, intStartPointer, 2, false);
                        // The CRC is computed from offset 0 with intStartPointer as the bound, and
                        // both sides are compared as long values.
                        if ((long)GarroVik.Communication.Base.CB.ControlBoxXCP.CalculateCRC16CCITT1021(btEEPROM, 0, intStartPointer) == (long)ui16MFTCRC16)
                        {
                            oConfigRev = oEEPROMImageParsedElements.ConfigVersion;
                            bResult = true;
                        }
                        else
                        {
                            bResult = false;
                        }
                    }
                    else
                    {
                        bResult = false;
                    }
                }
                else
                {
                    bResult = false;
                }
            }
            catch (Exception)
            {
                bResult = false;
            }
            return bResult;
        }
        #endregion

        #region Image building

        /// <summary>
        /// Build the MFT header for factory parameter; independent from the image type (Production or Calibration)
        /// </summary>
        /// <returns></returns>
        private byte[] GetFactoryParameterMFTHeader(Version oConfigVersion, int iEEPROMImageSize = C_FACTORY_IMAGE_SIZE)
        {
            // Treat V1, V1.0, V1.0.0 etc. all like V1.0.0
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            // BuildMFT also reports the start offset of the raw data, but only the header bytes
            // are returned.
            int intStartRawData;
            return MFTHeaderDMS.BuildMFT(GetHardwareInfo(), GetEEPROMImageElements(oConfigVersion, iEEPROMImageSize), out intStartRawData);
        }

        /// <summary>
        /// Fixed header fields for a factory image: the overall CRC takes the last two bytes of the
        /// image (for a size of 1024, offset 1022), payload data starts at offset 28, and config
        /// build, password and metadata pointer are 0.
        /// </summary>
        private SEEPROMImageBuildElements GetEEPROMImageElements(Version oConfigVersion, int iEEPROMImageSize = C_FACTORY_IMAGE_SIZE)
        {
            // Treat V1, V1.0, V1.0.0 etc. all like V1.0.0
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            SEEPROMImageBuildElements oEEPROMImageElements = new SEEPROMImageBuildElements();
            oEEPROMImageElements.ImageType = HardwareInfo.EFWParameterGroupType.FACTORY;
            oEEPROMImageElements.PointerToOverAllCRC = iEEPROMImageSize - 2;
            oEEPROMImageElements.ConfigVersion = oConfigVersion;
            oEEPROMImageElements.ConfigBuild = 0;
            oEEPROMImageElements.Password = 0;
            oEEPROMImageElements.Branding = 0xFF;
            oEEPROMImageElements.PointerToPayloadDataStart = 28;
            oEEPROMImageElements.PointerToMetadataStart = 0;
            return oEEPROMImageElements;
        }
        #endregion

        #region HWInfo
        /// <summary>
        /// This overload describes the Dynamic_Motion device and can be overridden; the static
        /// overload serves any device type.
        /// </summary>
        public virtual HardwareInfo GetHardwareInfo()
        {
            return GetHardwareInfo(EDevice.Dynamic_Motion);
        }

        public static HardwareInfo GetHardwareInfo(EDevice deviceType)
        {
            // Common HardwareInfo
            HardwareInfo oHardwareInfo = new HardwareInfo();

            int intEepromSize = C_FACTORY_IMAGE_SIZE;

            // Both branches use C_FACTORY_IMAGE_SIZE, so every device type gets the same EEPROM
            // size.
            if (deviceType == EDevice.Dynamic_Motion || deviceType == EDevice.DMDinline)
            {
                intEepromSize = C_FACTORY_IMAGE_SIZE;
            }
            oHardwareInfo.DeviceType = deviceType;
            oHardwareInfo.MagicNumber = HardwareInfo.EMagicNumber.STANDARD;
            oHardwareInfo.UseAlignment = true;
            oHardwareInfo.AlignmentModel = HardwareInfo.EAlignmentModel.LINEAR;
            oHardwareInfo.AlignmentLimit = 2;
            // Little-endian byte order with two-byte pointers and a fixed image size; the two-byte
            // reads in GetMFTHeaderConfigVersion use the same byte order.
            oHardwareInfo.Endian = EEndian.LittleEndian;
            oHardwareInfo.MaxEpromImageSize = intEepromSize;
            oHardwareInfo.UseFixedEpromImageSize = true;
            oHardwareInfo.PointerLength = 2;

            return oHardwareInfo;
        }
        #endregion

        #region Helper
        #region Converter
        /// <summary>
        /// True when the range from iStart of iLength bytes ends within the array, e.g. a 10-byte
        /// array allows start 8 with length 2 but not start 9.
        /// </summary>
        private bool CheckByteLimits(byte[] bValue, int iStart, int iLength)
        {
            bool bReturn = false;
            if (bValue.Length >= iStart + iLength)
            {
                bReturn = true;
            }
            return bReturn;
        }
        /// <summary>
        /// Copies iLength bytes, at most four, into a zeroed four-byte buffer and reads it with
        /// BitConverter, so unused high bytes are 0 and a two-byte read is never sign-extended:
        /// 0xFF 0xFF gives 65535, not -1. bInvertEndian places the bytes from the end of the buffer
        /// backwards.
        /// </summary>
        private int ConvertByteArray2Int32(byte[] bValue, int iStart, int iLength, bool bInvertEndian = false)
        {
            byte[] btarValue = new byte[4];
            for (int i = 0; i <= iLength - 1; i++)
            {
                if (bInvertEndian)
                {
                    btarValue[btarValue.Length - 1 - i] = bValue[iStart + i];
                }
                else
                {
                    btarValue[i] = bValue[iStart + i];
                }
            }
            return BitConverter.ToInt32(btarValue, 0);
        }

        /// <summary>
        /// Uses the same buffer scheme as ConvertByteArray2Int32, but only the first two buffer
        /// bytes reach the UInt16.
        /// </summary>
        private UInt16 ConvertByteArray2UInt16(byte[] bValue, int iStart, int iLength, bool bInvertEndian = false)
        {
            byte[] btarValue = new byte[4];
            for (int i = 0; i <= iLength - 1; i++)
            {
                if (bInvertEndian)
                {
                    btarValue[btarValue.Length - 1 - i] = bValue[iStart + i];
                }
                else
                {
                    btarValue[i] = bValue[iStart + i];
                }
            }
            return BitConverter.ToUInt16(btarValue, 0);
        }

        #region ExtractFirmwareValue

        /// <summary>
        /// Reads iBitcount bits from iOffset, counted in bytes unless bOffsetAsBitOffset is set.
        /// Bits use BitArray numbering, where bit k is bit k%8 of byte k/8 counted from the least
        /// significant bit. For a signed field the top bit weighs -2^(n-1): an 8-bit 0xFD gives 125
        /// - 128 = -3, while unsigned it gives 253.
        /// </summary>
        private Int64 ExtractedFirmwareValue64(byte[] bValue, ESigned oSigned, int iOffset, int iBitcount, bool bOffsetAsBitOffset = false)
        {
            BitArray bitarValue = new BitArray(bValue);
            int loopCnt = iBitcount;
            bool bit = false;
            long result = 0;
            bool signed = false;
            BitArray bitarValueNew = new BitArray(loopCnt);
            if (!bOffsetAsBitOffset)
            {
                iOffset = iOffset * 8;
            }
            if (oSigned == ESigned.SIGNED)
            {
                // Reading past the end of the array throws ArgumentOutOfRangeException.
                signed = bitarValue[iOffset + iBitcount - 1];
            }
            for (int i = 0; i < loopCnt; i++)
            {
                bit = bitarValue[iOffset + i];
                bitarValueNew[i] = bit;
                // For a negative value the sign bit is left out of the sum and added below as its
                // negative weight.
                if ((signed) && (i < (iBitcount - 1)))
                {
                    result += bit ? (long)1 << i : (long)0;
                }
                else if (!signed)
                {
                    result += bit ? (long)1 << i : (long)0;
                }
            }
            if (signed)
            {
                result = (((long)1 << (iBitcount - 1)) * (-1)) + result;
            }
            return result;
        }

        /// <summary>
        /// Uses the same bit numbering as ExtractedFirmwareValue64 but sums all bits, the sign bit
        /// included, and subtracts 2^n when the sign bit is set: 0xFD as 8-bit signed gives 253 -
        /// 256 = -3.
        /// </summary>
        private Int64 ExtractedFirmwareValue64_KIGenerated(byte[] bValue, ESigned oSigned, int iOffset, int iBitcount, bool bOffsetAsBitOffset)
        {
            Int64 parm = ExtractedFirmwareValue64(bValue, oSigned, iOffset, iBitcount, bOffsetAsBitOffset);
            BitArray bitarValue = new BitArray(bValue);
            int loopCnt = iBitcount;
            long result = 0;
            bool signed = false;
            if (!bOffsetAsBitOffset)
            {
                iOffset = iOffset * 8;
            }
            if (oSigned == ESigned.SIGNED)
            {
                signed = bitarValue[iOffset + iBitcount - 1];
            }

            for (int i = 0; i < loopCnt; i++)
            {
                Boolean bit = bitarValue[iOffset + i];
                result |= (bit ? (long)1 : (long)0) << i;
            }
            if (signed)
            {
                result -= (long)1 << iBitcount;
            }
            return result;
        }

        /// <summary>
        /// Unlike the BitArray-based readers, bit positions count from the most significant bit of
        /// each byte, while the first bit read becomes the result's least significant bit. E.g.
        /// offset 0, 4 bits, byte 0xA0 reads 1,0,1,0, giving 0b0101 = 5, where
        /// ExtractedFirmwareValue32 gives 0.
        /// </summary>
        private int ExtractedFirmwareValue32_KIGenerated(byte[] bValue, ESigned oSigned, int iOffset, int iBitcount, bool bOffsetAsBitOffset)
        {
            int result = 0;
            bool signed = false;
            if (!bOffsetAsBitOffset)
            {
                iOffset *= 8;
            }
            if (oSigned == ESigned.SIGNED)
            {
                int signBitPosition = iOffset + iBitcount - 1;
                int signByteIndex = signBitPosition / 8;
                int signBitOffset = signBitPosition % 8;
                // In this numbering the sign bit is the last bit read.
                signed = (bValue[signByteIndex] & (1 << (7 - signBitOffset))) != 0;
            }
            for (int i = 0; i < iBitcount; i++)
            {
                int bitPosition = iOffset + i;
                int byteIndex = bitPosition / 8;
                int bitOffset = bitPosition % 8;
                int bitValue = (bValue[byteIndex] >> (7 - bitOffset)) & 1;
                result |= bitValue << i;
            }
            if (signed)
            {
                // Subtracting 2^n turns a set sign bit into the two's-complement value, e.g. four
                // bits read as 0b1101 = 13 become -3.
                result -= 1 << iBitcount;
            }
            return result;
        }


        /// <summary>
        /// The int counterpart of ExtractedFirmwareValue64, with the same bit numbering and sign
        /// handling; results must fit in an int.
        /// </summary>
        private int ExtractedFirmwareValue32(byte[] bValue, ESigned oSigned, int iOffset, int iBitcount, bool bOffsetAsBitOffset)
        {
            BitArray bitarValue = new BitArray(bValue);
            int loopCnt = iBitcount;
            bool bit = false;
            int result = 0;
            bool signed = false;
            BitArray bitarValueNew = new BitArray(loopCnt);
            if (!bOffsetAsBitOffset)
            {
                iOffset = iOffset * 8;
            }
            if (oSigned == ESigned.SIGNED)
            {
                signed = bitarValue[iOffset + iBitcount - 1];
            }
            for (int i = 0; i < loopCnt; i++)
            {
                bit = bitarValue[iOffset + i];
                bitarValueNew[i] = bit;
                if ((signed) && (i < (iBitcount - 1)))
                {
                    result += bit ? 1 << i : 0;
                }
                else if (!signed)
                {
                    result += bit ? 1 << i : 0;
                }
            }
            if (signed)
            {
                result = ((1 << (iBitcount - 1)) * (-1)) + result;
            }
            return result;
        }

        #endregion
        #region Insert

        /// <summary>
        /// Copies oBitArray bit by bit into the container from bit iOffset on, overwriting those
        /// positions and leaving the rest untouched; the container must hold iOffset plus the
        /// copied length, or Set throws.
        /// </summary>
        private void InsertBitArrayIntoContainer(ref BitArray oContainerBitArray, BitArray oBitArray, int iOffset)
        {
            int i = 0;
            i = iOffset;
            foreach (bool bitBit in oBitArray)
            {
                oContainerBitArray.Set(i, bitBit);
                i++;
            }
        }
        /// <summary>
        /// Writes the low Length bits of the long's BitConverter bytes into the given array and
        /// returns that same instance. On a little-endian host, bit i of the value lands at index
        /// i, so negative values keep their two's-complement low bits.
        /// </summary>
        private BitArray InsertIntValueIntoBitArray(long iFirmwareValue, BitArray oBitArray)
        {
            return InsertByteIntoBitArray(BitConverter.GetBytes(iFirmwareValue), oBitArray);
        }
        private BitArray InsertByteIntoBitArray(byte[] oByteArray, BitArray oBitArray)
        {
            int iLength = oBitArray.Length;
            int iCnt2 = 0;
            bool b = false;
            int iBytes = (int)Math.Round(oBitArray.Length / 8d);
            if ((oBitArray.Length % 8) > 0)
            {
                iBytes++;
            }
            BitArray bit = new BitArray(oByteArray);
            // Target positions beyond the 64 source bits are filled with false, so fields wider
            // than 64 bits are zero-padded.
            for (iCnt2 = 0; iCnt2 < iLength; iCnt2++)
            {
                if (iCnt2 < bit.Length)
                {
                    b = bit[iCnt2];
                }
                else
                {
                    b = false;
                }
                oBitArray.Set(iCnt2, b);
            }
            return oBitArray;
        }

        /// <summary>
        /// Packs bits least-significant first into Count/8 bytes rounded up: bit k becomes bit k%8
        /// of byte k/8, so a 12-bit array yields 2 bytes with bits 8-11 in the low nibble of the
        /// second byte.
        /// </summary>
        private byte[] ConvertBitArray2ByteArray(BitArray btarSource)
        {
            try
            {
                byte[] btarTarget;
                if ((btarSource.Count % 8) == 0)
                {
                    btarTarget = new byte[btarSource.Count >> 3];
                }
                else
                {
                    btarTarget = new byte[(btarSource.Count >> 3) + 1];
                }
                int iByte = 0;
                int iBit = 0;
                foreach (bool b in btarSource)
                {
                    // Adding 1 << iBit sets that bit, since each position in a byte is visited
                    // once and no carries can occur.
                    btarTarget[iByte] += Convert.ToByte(b ? 1 << iBit : 0);
                    if (iBit == 7)
                    {
                        iBit = 0;
                        iByte++;
                    }
                    else
                    {
                        iBit++;
                    }
                }
                return btarTarget;
            }
            catch (Exception ex)
            {
                // Any failure is rethrown as ArgumentException that carries only the original
                // message.
                throw new System.ArgumentException(ex.Message);
            }
        }
        #endregion

        #region Checky
        /// <summary>
        /// Computes the range for iBitcount bits and reports whether the value lies in it, e.g.
        /// -128..127 for 8 bits signed and 0..255 for 8 bits unsigned; a bit count below 1 throws.
        /// </summary>
        public static bool IsValueFittingBitcount(long intFirmwareValue, int iBitcount, ESigned signed, out long iPosMaxValue, out long iNegMaxValue)
        {
            bool bReturn = false;
            iPosMaxValue = 0;
            iNegMaxValue = 0;
            if (iBitcount < 1)
            {
                throw new Exception("Bitcount of firmware parameter is smaller then 1!");
            }
            switch (signed)
            {
                case ESigned.SIGNED:
                    iNegMaxValue = -(Convert.ToInt64(1) << (iBitcount - 1));
                    iPosMaxValue = (Convert.ToInt64(1) << (iBitcount - 1)) - 1;
                    break;
                case ESigned.UNSIGNED:
                    // Negative input for an unsigned field is logged and throws rather than
                    // returning false; GetPayloadDataInternal passes the reinterpreted unsigned
                    // value for this reason.
                    if (intFirmwareValue < 0)
                    {
                        ShowAndLogDebugMessageStatic("Error: Firmware value is negative, although parameter is defined as unsigned for value: " + intFirmwareValue, EDebugLevel.ERROR);
                        throw new Exception("Firmware value is negative, although parameter is defined as unsigned for value: " + intFirmwareValue);
                    }
                    iNegMaxValue = 0;
                    iPosMaxValue = (Convert.ToInt64(1) << (iBitcount)) - 1;
                    break;
                // This case always throws after setting the bounds, so a NOT_SPECIFIED value is
                // never reported as fitting.
                case ESigned.NOT_SPECIFIED:
                    iNegMaxValue = 0;
                    iPosMaxValue = Convert.ToInt64((1 << iBitcount) - 1);
                    throw new Exception("FW value not fitting " + intFirmwareValue.ToString());
            }
            // A signedness outside the three cases leaves both bounds at 0, so only 0 fits.
            if ((intFirmwareValue <= iPosMaxValue) && (intFirmwareValue >= iNegMaxValue))
            {
                bReturn = true;
            }
            return bReturn;
        }
        #endregion
        #endregion
        #endregion

        #region Init/Reset MessageHandler


        protected void Init()
        {
            #region Init Lazy dictionaries
            // Two lazy per-version views of the parameter definitions are set up, one as a sorted
            // list and one as a dictionary keyed by ID.
            oLazyParameterSetDefinitions = new LazyDictionary<Version, SortedList<int, SParameterDefinition>>(
                delegate (Version o)
                {
                    // The structure for a version is built on first request; the indexer then
                    // needs BuildParameterStructure to have added the version, or it throws
                    // KeyNotFoundException.
                    if (!oParameterSetDefinitions.ContainsKey(o))
                        BuildParameterStructure(o);
                    return oParameterSetDefinitions[o];
                },
                delegate (Version o)
                {
                    // Answers whether the version is one of SupportedVersions.
                    return SupportedVersions.Contains(o);
                });
            oLazyParameterSetDefinitionsDict = new LazyDictionary<Version, Dictionary<int, SParameterDefinition>>(
                delegate (Version o)
                {
                    if (!oParameterSetDefinitionsDict.ContainsKey(o))
                        BuildParameterStructure(o);
                    return oParameterSetDefinitionsDict[o];
                },
                delegate (Version o)
                {
                    return SupportedVersions.Contains(o);
                });
            #endregion
        }
        #endregion
        #region Responsibility Filters

        /// <summary>
        /// Holt raus, ob er eine ResponsibiltyFilter hat für eine bestimmte Config Version
        /// </summary>
        /// <param name="oVersion"></param>
        /// <returns></returns>
        public bool HasResponsibilityFilter(Version oVersion)
        {
            // Parsing runs on every call for a known version, which includes each
            // getResponsibilityFilterList call; e.g. a list of ["N/A"] then gives false, ["A"]
            // gives true and ["N/A", "B"] gives true.
            if (ResponsibiltyFilter.ContainsKey(oVersion))
            {
                parseResponsibilityFilter(oVersion);
            }

            // True for more than one entry, or for a single entry that is neither "N/A" nor "".
            return ResponsibiltyFilter.ContainsKey(oVersion) && ResponsibiltyFilter[oVersion] != null && (ResponsibiltyFilter[oVersion].Count > 1 || ResponsibiltyFilter[oVersion].Count == 1 && !ResponsibiltyFilter[oVersion].Contains("N/A") && !ResponsibiltyFilter[oVersion].Contains(""));
        }

        /// <summary>
        /// Ich geb dir die ResponsibiltyFilter für die ConfigVersion oVersion zurück
        /// !!!! Sync zu HasResponsibilityFilter beachten!!!!!!
        /// </summary>
        /// <param name="oVersion"></param>
        /// <returns></returns>
        public List<string> getResponsibilityFilterList(Version oVersion)
        {
            // An empty list comes back whenever HasResponsibilityFilter is false, so a single
            // "N/A" or empty entry is never returned.
            if (HasResponsibilityFilter(oVersion))
            {
                return this.ResponsibiltyFilter[oVersion];
            }
            else
            {
                return new List<string>();
            }
        }
        #endregion
    }
}
