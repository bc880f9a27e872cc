/*
 * Builds and checks factory parameter images per configuration version. Definitions are looked up
 * by the version after GetParsedVersion(…, 3) has been applied, and nested COMPLEX parameters are
 * flattened into one ID-keyed dictionary. PC values pass through CalculateFWValues, which turns
 * the chosen parameters into firmware longs and into byte arrays sized from each definition's
 * Bitcount. BuildInternal joins a header, a payload, optional zero fill and a two-byte CRC into
 * the EEPROM image. Build and GetPayloadData run their worker either directly or, when
 * UseThreading is set, on a background thread while the calling thread keeps calling
 * Communication.GUIUpdate.
 */
#define DEBUGLEVEL_ENABLED
#define DEBUG_WRITE_FILE_ENABLED
#define MEASURE_TIME
#define DEBUG_ENABLED
#define TRACE_ENABLED
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using Debug = GarroVik.Communication.Base.DataTypes.Debug;
using de.lorrezo.LIN.Devices;
using System.ComponentModel;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// Size of the whole factory image in EEPROM
        /// </summary>
        private const int C_FACTORY_IMAGE_SIZE = 0x100;

        ///<inheritdoc/>
        public SParameterDefinition GetParameterDefinition(Version oConfigVersion, int iID)
        {
            // The version is passed through GetParsedVersion with three components before lookup,
            // so callers may pass a longer version and still hit the dictionary key.
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            if (ParameterSetDefinitionsDict.ContainsKey(oConfigVersion) && ParameterSetDefinitionsDict[oConfigVersion].ContainsKey(iID))
            {
                return ParameterSetDefinitionsDict[oConfigVersion][iID];
            }
            else
            {
                // An unknown version or ID gives a definition with ParameterID -1 rather than null
                // or an exception, so callers must test ParameterID.
                return new SParameterDefinition
                {
                    ParameterID = -1
                };
            }
        }


        /// <summary>
        /// Create a flat structure out of a complex structure by iterating through the subparameters and create a dictionary
        /// return a dictionary containing all parameters with their key and their parameterdefinition
        /// </summary>
        /// <param name="slSortedParameterList"></param>
        /// <returns></returns>
        protected Dictionary<int, SParameterDefinition> GetFlatParameterStructure(SortedList<int, SParameterDefinition> slSortedParameterList, Version oVersion)
        {
            // The result is keyed by each definition's ParameterID, not by the sorted list key. A
            // ParameterID that appears twice, even once nested and once at top level, makes Add
            // throw ArgumentException.
            Dictionary<int, SParameterDefinition> lFlatStructure = new Dictionary<int, SParameterDefinition>();

            // A null version suppresses the header and footer log lines. The recursive call at 69
            // passes null, so only the outermost call prints them.
            if (oVersion != null)
            {
                ShowAndLogDebugMessage("---------------------------------------------", Debug.EDebugLevel.VERBOSE);
                ShowAndLogDebugMessage("Parameter Structure for: " + oVersion.ToString(), Debug.EDebugLevel.VERBOSE);
                ShowAndLogDebugMessage("---------------------------------------------", Debug.EDebugLevel.VERBOSE);
            }

            foreach (KeyValuePair<int, SParameterDefinition> oKeyValue in slSortedParameterList)
            {
                if (oKeyValue.Value.ParameterTypeEn == EFWParameterType.COMPLEX)
                {
                    ShowAndLogDebugMessage(" STRUCT: " + oKeyValue.Value.ParameterID.ToString() + " " + oKeyValue.Value.Description.ToString(), Debug.EDebugLevel.VERBOSE);

                    // The recursion flattens a COMPLEX entry's own ParameterList, including deeper
                    // COMPLEX entries, and returns only leaf parameters.
                    foreach (KeyValuePair<int, SParameterDefinition> oKeyValueSub in GetFlatParameterStructure(oKeyValue.Value.ParameterList, null))
                    {
                        ShowAndLogDebugMessage("   Parameter: " + oKeyValueSub.Value.ParameterID.ToString() + " " + oKeyValueSub.Value.Description.ToString() + " " + oKeyValueSub.Value.SignedEn.ToString() + "_" + oKeyValueSub.Value.Bitcount.ToString() + (oKeyValueSub.Value.Scaling == 0 ? "" : " Scaling: " + oKeyValueSub.Value.Scaling.ToString()), Debug.EDebugLevel.VERBOSE);
                        // Only the sub-parameters are added, so the COMPLEX container itself never
                        // appears in the flat dictionary.
                        lFlatStructure.Add(oKeyValueSub.Value.ParameterID, oKeyValueSub.Value);
                    }
                }
                else
                {
                    if (oVersion != null)
                    {
                        ShowAndLogDebugMessage("Parameter: " + oKeyValue.Value.ParameterID.ToString() + " " + oKeyValue.Value.Description.ToString() + " " + oKeyValue.Value.SignedEn.ToString() + "_" + oKeyValue.Value.Bitcount.ToString() + (oKeyValue.Value.Scaling == 0 ? "" : " Scaling: " + oKeyValue.Value.Scaling.ToString()), Debug.EDebugLevel.VERBOSE);
                    }
                    lFlatStructure.Add(oKeyValue.Value.ParameterID, oKeyValue.Value);
                }
            }
            if (oVersion != null)
            {
                ShowAndLogDebugMessage("---------------------------------------------", Debug.EDebugLevel.VERBOSE);
            }

            return lFlatStructure;
        }

        /// <summary>
        /// Build threading wrapper function for building the eeprom
        /// </summary>
        /// <param name="oConfigVersion"></param>
        /// <param name="btEEPROMImage"></param>
        /// <param name="btPayload"></param>
        /// <param name="lstErrors"></param>
        /// <returns></returns>
        private bool BuildThreading(Version oConfigVersion, out byte[] btEEPROMImage, byte[] btPayload, out List<string> lstErrors)
        {
            // These locals are captured by the thread lambda and are the only channel for the
            // worker's results back to this method.
            bool bResult = false;
            bool bConnectFinished = false;
            byte[] btEEPROMImageTMP = new byte[0];

            List<string> lstErrorsTMP = new List<string>();
            lstErrors = new List<string>();

            // The worker runs at below-normal priority as a background thread, so it does not keep
            // the process alive on exit.
            Thread connectThread = new Thread(() =>
            {
                bResult = this.BuildInternal(oConfigVersion, out btEEPROMImageTMP, btPayload, out lstErrorsTMP);
                bConnectFinished = true;
            })
            {
                IsBackground = true,
                Priority = ThreadPriority.BelowNormal
            };
            connectThread.Start();
            // The calling thread polls the finish flag every 10 ms and calls
            // Communication.GUIUpdate each time, so the caller stays responsive while the build
            // runs.
            while (!bConnectFinished)
            {
                Communication.GUIUpdate();
                Thread.Sleep(10);
            }
            // Join waits until the worker has fully ended before the captured temporaries are
            // read.
            connectThread.Join();
            btEEPROMImage = btEEPROMImageTMP;
            // The errors are copied into the list created at 107, which is the one handed back
            // through the out parameter.
            lstErrors.AddRange(lstErrorsTMP);
            return bResult;
        }

        /// <summary>
        /// Build the new eeprom
        /// </summary>
        /// <param name="oConfigVersion"></param>
        /// <param name="btEEPROMImage"></param>
        /// <param name="btPayload"></param>
        /// <returns></returns>
        private bool Build(Version oConfigVersion, out byte[] btEEPROMImage, byte[] btPayload, out List<string> lstErrors)
        {
            // UseThreading only chooses how BuildInternal is run. The result and the out values
            // are the same either way.
            if (UseThreading)
            {
                return BuildThreading(oConfigVersion, out btEEPROMImage, btPayload, out lstErrors);
            }
            else
            {
                return BuildInternal(oConfigVersion, out btEEPROMImage, btPayload, out lstErrors);
            }
        }

        /// <summary>
        /// Build the new eeprom
        /// </summary>
        /// <param name="oConfigVersion"></param>
        /// <param name="btEEPROMImage"></param>
        /// <param name="btPayload"></param>
        /// <returns></returns>
        private bool BuildInternal(Version oConfigVersion, out byte[] btEEPROMImage, byte[] btPayload, out List<string> lstErrors)
        {
            List<byte[]> lstEEPROMImage = new List<byte[]>();
            int iSize = 0;
            lstErrors = new List<string>();

            // The image starts empty, so an unknown version returns false with a zero-length image
            // and no error entry.
            btEEPROMImage = new byte[0];
            try
            {
                oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

                if (!ParameterSetDefinitions.ContainsKey(oConfigVersion))
                {
                    // Only ParameterSetDefinitions is checked here. lstErrors stays empty on this
                    // path.
                    return false;
                }
                HardwareInfo oHInfo = GetHardwareInfo();

                // The version is recorded on the instance before the header is built.
                oFactoryConfigVersion = oConfigVersion;

                DebugSleep();

                //Header for complete immage
                byte[] btHeaderSystem = GetFactoryParameterMFTHeader(oConfigVersion, C_FACTORY_IMAGE_SIZE);
                // The header comes first and the placeholder comes last in the list. The CRC step
                // at 207–208 depends on this order to strip both ends.
                lstEEPROMImage.Add(btHeaderSystem);

                //Add payload
                lstEEPROMImage.Add(btPayload);

                //Fill image to max eeprom size for current configuration and firmware version
                if (oHInfo.UseFixedEpromImageSize)
                {
                    // In fixed-size mode iSize becomes the header plus payload length. Example: a
                    // 16-byte header and a 100-byte payload give 116, so the fill is 256 − 116 − 2
                    // = 138 and the image totals 256 bytes.
                    lstEEPROMImage.ForEach(o => iSize += o.Length);
                    int iAppendFill = C_FACTORY_IMAGE_SIZE - iSize - 2;

                    // If header plus payload leave no room, no fill is added, and the exact-size
                    // check at 220 then rejects any total other than 256.
                    if (iAppendFill > 0)
                    {
                        lstEEPROMImage.Add(new byte[iAppendFill]);
                        iSize += iAppendFill;
                    }
                }

                ////size
                iSize += 2;
                ////size
                byte[] btSizeAsByteArray = new byte[2];
                // Two zero bytes reserve the tail of the image. They are overwritten with the CRC
                // after the parts are joined.
                lstEEPROMImage.Add(btSizeAsByteArray);

                btEEPROMImage = MFTHeaderDMS.ConvertListOfByteArraysToByteArray(lstEEPROMImage);

                // CRC Calculation
                var lstData = lstEEPROMImage.Select(o => (byte[])o.Clone()).ToList();
                // Removing the first and last parts makes the CRC cover only the payload and any
                // fill, not the header or the CRC slot itself.
                lstData.RemoveAt(0);
                lstData.RemoveAt(lstData.Count - 1);
                // BitConverter gives the CRC bytes in machine byte order. Only the first two bytes
                // are written into the last two image bytes.
                byte[] btCRC = BitConverter.GetBytes(ControlBoxXCP.CalculateCRC16CCITT1021(lstData));

                btEEPROMImage[btEEPROMImage.Length - 2] = btCRC[0];
                btEEPROMImage[btEEPROMImage.Length - 1] = btCRC[1];

                //Check if eeprom size is exceeded
                if (oHInfo.MaxEpromImageSize > 0 && btEEPROMImage.Length > oHInfo.MaxEpromImageSize)
                {
                    // This exception is caught at 227, so the method returns false while
                    // btEEPROMImage still holds the built image assigned at 203.
                    throw new Exception("There is not enough space in the eprom for factory parameterset" + Environment.NewLine + "clsFactoryLOGICdrive2_0 - buildFactoryEEPROM");
                }

                if (oHInfo.UseFixedEpromImageSize && btEEPROMImage.Length != C_FACTORY_IMAGE_SIZE)
                {
                    throw new Exception("Invalid eprom size for factory parameterset" + Environment.NewLine + "clsFactoryLOGICdrive2_0 - buildFactoryEEPROM");
                }
            }
            catch (Exception)
            {
                // Every failure, including exceptions from the header or CRC helpers, collapses
                // into false without an entry in lstErrors.
                return false;
            }
            return true;
        }

        ///<inheritdoc/>
        public bool CheckParameterStructure(Version oConfigVersion, Dictionary<int, decimal> dictPCParameter, out List<string> lstErrors)
        {
            oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);
            lstErrors = new List<string>();

            // Existence is tested in ParameterSetDefinitions, while the definitions themselves are
            // read from ParameterSetDefinitionsDict at 245.
            if (!ParameterSetDefinitions.ContainsKey(oConfigVersion))
            {
                lstErrors.Add("Config version unknown: " + oConfigVersion.ToString());
                return false;
            }

            Dictionary<int, SParameterDefinition> dictStructure = new Dictionary<int, SParameterDefinition>();
            foreach (var oParameter in ParameterSetDefinitionsDict[oConfigVersion])
            {
                // Parameters classified FW_PARAMETER are left out, so the PC dictionary is
                // expected to hold exactly the remaining IDs.
                if (oParameter.Value.ParamClassificationEn != EParameterClassification.FW_PARAMETER)
                {
                    dictStructure.Add(oParameter.Key, oParameter.Value);
                }
            }
            // The counts must match exactly, so extra PC keys fail here. Example: 10 non-firmware
            // definitions against 11 PC values is rejected.
            if (dictStructure is null || dictStructure.Count != dictPCParameter.Count)
            {
                lstErrors.Add("Parameter structure not available or invalid parameter count");
                return false;
            }

            // With equal counts, finding every definition ID in the PC dictionary means both key
            // sets are identical. The first missing ID returns at once, so only one error is
            // reported.
            foreach (var item in dictStructure)
            {
                if (!dictPCParameter.ContainsKey(item.Key))
                {

                    lstErrors.Add("Parameter ID is not available " + item.Key);
                    return false;
                }
            }
            return true;
        }

        public int CalculateFWValues(Version oConfigVersion, Dictionary<int, decimal> dictAllPCParameter, List<int> lstChosenParameter, out Dictionary<int, byte[]> dictFWParameter)
        {
            // The long-valued results are discarded, and only the byte arrays are returned.
            return CalculateFWValues(oConfigVersion, dictAllPCParameter, lstChosenParameter, out Dictionary<int, long> _, out dictFWParameter);
        }


        public int CalculateFWValues(Version oConfigVersion, Dictionary<int, decimal> dictAllPCParameter, List<int> lstChosenParameter, out Dictionary<int, long> dictFWParameter)
        {
            // The byte-array results are discarded, and only the long values are returned.
            return CalculateFWValues(oConfigVersion, dictAllPCParameter, lstChosenParameter, out dictFWParameter, out Dictionary<int, byte[]> _);
        }

        private int CalculateFWValues(Version oConfigVersion, Dictionary<int, decimal> dictAllPCParameter, List<int> lstChosenParameter, out Dictionary<int, long> dictFWParameter, out Dictionary<int, byte[]> dictFWParameterData)
        {
            // The return value is the number of converted parameters, or −1 for an unknown
            // version, −10 if any chosen ID is missing, or −99 on any exception.
            int iResult = 0;
            dictFWParameter = new Dictionary<int, long>();
            dictFWParameterData = new Dictionary<int, byte[]>();

            byte[] btPayloadData;

            try
            {
                oConfigVersion = GetParsedVersion(oConfigVersion.ToString(), 3);

                if (ParameterSetDefinitionsDict.ContainsKey(oConfigVersion))
                {
                    Dictionary<int, SParameterDefinition> dictStructure = ParameterSetDefinitionsDict[oConfigVersion];

                    // A duplicate ID in lstChosenParameter makes the dictionary Add throw, which
                    // ends in −99.
                    foreach (int iKey in lstChosenParameter)
                    {
                        DebugSleep();

                        if (dictStructure.ContainsKey(iKey) && dictAllPCParameter.ContainsKey(iKey))
                        {
                            SParameterDefinition oPDef = dictStructure[iKey];
                            decimal dValue = dictAllPCParameter[iKey];
                            long lValue = 0;

                            if (oPDef.ConvertFunctionToFW == null)//normal unsigned parameter conversion with base and optional offset
                            {
                                // Convert.ToInt64 rounds the decimal to the nearest integer, with
                                // halves going to even, and throws OverflowException outside the
                                // long range, which also ends in −99.
                                lValue = Convert.ToInt64(dValue);
                            }
                            else //handling scaling in special function
                            {
                                // The conversion function receives the definition, the value and
                                // the whole PC dictionary, so it can depend on other parameters.
                                // Its result is then rounded the same way as at 309.
                                lValue = Convert.ToInt64(oPDef.ConvertFunctionToFW(oPDef, dValue, dictAllPCParameter));
                            }

                            dictFWParameter.Add(iKey, lValue);

                            // This is the byte count, rounded up from Bitcount. Example: 12 bits
                            // give 1 + 1 = 2 bytes, 16 bits give 2, and 0 bits give an empty
                            // array.
                            int iByteCount = (oPDef.Bitcount / 8) + ((oPDef.Bitcount % 8) > 0 ? 1 : 0);
                            btPayloadData = new byte[iByteCount];

                            // Only the first iByteCount bytes of the long are kept, so higher bits
                            // are dropped without a range check. Example: 300 with Bitcount 8
                            // becomes 0x2C on a little-endian machine. A Bitcount above 64 asks
                            // for more than 8 bytes and throws.
                            Array.Copy(BitConverter.GetBytes(lValue), 0, btPayloadData, 0, iByteCount);
                            dictFWParameterData.Add(iKey, btPayloadData);
                            // Counting stops once iResult has gone negative.
                            if (iResult >= 0) iResult++;
                        }
                        else
                        {
                            // A missing ID sets -10 but the loop goes on; later valid IDs are
                            // still converted but leave the -10 error marker in place.
                            iResult = -10;//Adjust structure failed
                        }
                    }
                }
                else
                {
                    // An unknown version leaves both out dictionaries empty.
                    iResult = -1;
                }
            }
            catch (Exception)
            {
                // Entries converted before the exception stay in both out dictionaries, so callers
                // must check the return value before using them.
                iResult = -99;
            }

            return iResult;
        }

        /// <summary>
        /// This uses the same thread-and-poll pattern as BuildThreading. The optional complex
        /// parameter and its element list are passed unchanged to GetPayloadDataInternal.
        /// </summary>
        private bool GetPayloadDataThreading(Version oConfigVersion, Dictionary<int, long> dictPayload, Dictionary<int, decimal> dictMergePCParameter, Dictionary<int, long> dictMergeFWParameter, out byte[] payload, out List<string> lstErrors, SParameterDefinition oComplexParameter = default, SortedList<int, SParameterDefinition> slComplexParameterElements = null)
        {
            bool bResult = false;
            bool bConnectFinished = false;
            byte[] payloadTMP = new byte[0];

            List<string> lstErrorsTMP = new List<string>();
            lstErrors = new List<string>();

            Thread connectThread = new Thread(() =>
            {
                bResult = this.GetPayloadDataInternal(oConfigVersion, dictPayload, dictMergePCParameter, dictMergeFWParameter, out payloadTMP, out lstErrorsTMP, oComplexParameter, slComplexParameterElements);
                bConnectFinished = true;
            })
            {
                IsBackground = true,
                Priority = ThreadPriority.BelowNormal
            };
            connectThread.Start();
            // The calling thread loops on GUIUpdate every 10 ms until the worker sets the flag,
            // then joins before reading payloadTMP.
            while (!bConnectFinished)
            {
                Communication.GUIUpdate();
                Thread.Sleep(10);
            }
            connectThread.Join();
            payload = payloadTMP;
            lstErrors.AddRange(lstErrorsTMP);
            return bResult;
        }

        private bool GetPayloadData(Version oConfigVersion, Dictionary<int, long> dictPayload, Dictionary<int, decimal> dictMergePCParameter, Dictionary<int, long> dictMergeFWParameter, out byte[] payload, out List<string> lstErrors, SParameterDefinition oComplexParameter = default, SortedList<int, SParameterDefinition> slComplexParameterElements = null)
        {
            // UseThreading only chooses whether GetPayloadDataInternal runs on a background
            // thread. The arguments are passed through unchanged either way.
            if (UseThreading)
            {
                return GetPayloadDataThreading(oConfigVersion, dictPayload, dictMergePCParameter, dictMergeFWParameter, out payload, out lstErrors, oComplexParameter, slComplexParameterElements);
            }
            else
            {
                return GetPayloadDataInternal(oConfigVersion, dictPayload, dictMergePCParameter, dictMergeFWParameter, out payload, out lstErrors, oComplexParameter, slComplexParameterElements);
            }
        }
    }
}
