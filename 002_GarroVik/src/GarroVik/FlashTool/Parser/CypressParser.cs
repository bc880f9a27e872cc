/*
 * Reads a Cypress flash image, given as text or as a file path, into a list of SCypressDataLine
 * rows, which the CypressFlashImage setter passes to a FlashDataJos. Both readers reset the
 * address bounds on FlashData and assign a new list through CypressFlashImage. They then feed each
 * line to parseHexFileLine until the input ends or a line fails, and any exception becomes
 * FLASHIMAGE_PARSING_ERROR. Lines without a leading ':' are skipped, and every other line is
 * hex-decoded and split into an info field, a data field and a trailing checksum byte. Device
 * classes come from the app header's product list, matched against ControlBox.SupportedDevices.
 */
using System;
using System.Collections.Generic;
using System.IO;
using static GarroVik.Communication.Base.BL.CypressBootloader;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.AppHeader;
using GarroVik.FlashTool.FlashData;

namespace GarroVik.FlashTool.Parser
{
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)]
    public class CypressParser : IHexFileParser
    {
        public IAppInfoHeader AppInfoHeader
        {
            // The null-conditional chain returns null instead of throwing when FlashData or its
            // header parser is missing; ToString then fails on the null and its catch produces the
            // fallback text.
            get { return FlashData?.AppHeaderInfoParser?.AppInfoHeader; }
        }

        /// <summary>
        /// The default is a FlashDataJos for the Cypress bootloader, which the CypressFlashImage
        /// setter looks for; if FlashData is replaced by another type, the rows are no longer
        /// passed on.
        /// </summary>
        public FlashDataAbstract FlashData { get; set; } = new FlashDataJos(EBootloader.Cypress);
        internal FlashDataAbstract[] FlashDataBlocks { get; set; }
        public string FilePath { get; set; }

        private List<SCypressDataLine> lstCypressFlashImage;

        /// <summary>The rows of the file; the flash data carries the same list for the Cypress flasher.</summary>
        public List<SCypressDataLine> CypressFlashImage
        {
            get { return this.lstCypressFlashImage; }
            set
            {
                this.lstCypressFlashImage = value;
                // The rows are forwarded only when FlashData is a FlashDataJos; with null or any
                // other type only the local field is set.
                if (this.FlashData is FlashDataJos oFlashData)
                {
                    oFlashData.CypressFlashImage = value;
                }
            }
        }

        public ECommunicationError readHexData(string strHexData, bool bIgnoreAppHeaderCheck)
        {
            ECommunicationError oError = ECommunicationError.OK;
            bool bEOF = false;
            // The bounds are reset to int.MaxValue and 0 before reading; nothing in this class
            // updates them afterwards.
            FlashData.FirstStartAddress = int.MaxValue;
            FlashData.LastAddress = 0;

            // Text input is marked "embedded" in FilePath, which ToString prints in place of a
            // path.
            FilePath = "embedded";

            try
            {
                StringReader oSR = new StringReader(strHexData);

                try
                {
                    // A new list is assigned through the property rather than cleared, so
                    // FlashDataJos receives the new list before any row is added.
                    CypressFlashImage = new List<SCypressDataLine>();

                    while (oSR.Peek() >= 0)
                    {
                        oError = parseHexFileLine(oSR.ReadLine(), ref bEOF);

                        // parseHexFileLine never sets bEOF, so the loop stops only at the end of
                        // the input or at the first line that is not OK.
                        if (oError != ECommunicationError.OK || bEOF) break;
                    }
                }
                catch (System.Exception)
                {
                    // Malformed rows end up here, for example when a length field points past the
                    // decoded bytes and Array.Copy throws.
                    oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }

                oSR.Close();
            }
            catch (System.Exception)
            {
                oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
            }

            return (oError);
        }

        public ECommunicationError readHexData(string strHexData)
        {
            return readHexData(strHexData, false);
        }

        public ECommunicationError readHexFile(string strPath, bool bIgnoreAppHeaderCheck)
        {
            ECommunicationError oError = ECommunicationError.OK;
            bool bEOF = false;

            // check Filepath
            string strPathFull = "";
            try
            {
                // GetFullPath throws on empty or invalid paths; that returns FLASHIMAGE_READ_ERROR
                // before any state is changed.
                strPathFull = Path.GetFullPath(strPath);
            }
            catch (System.Exception)
            {
                return (ECommunicationError.FLASHIMAGE_READ_ERROR);
            }

            if (File.Exists(strPathFull))
            {
                // FilePath is set only for an existing file and before parsing, so it names the
                // file even when parsing fails.
                this.FilePath = strPathFull;

                this.FlashData.FirstStartAddress = int.MaxValue;
                this.FlashData.LastAddress = 0;
                this.FlashDataBlocks = null;

                try
                {
                    var fl = new FileInfo(strPathFull);
                    FileStream oFS = new FileStream(strPathFull, FileMode.Open, FileAccess.Read);

                    StreamReader oSR = new StreamReader(oFS);

                    try
                    {
                        CypressFlashImage = new List<SCypressDataLine>();

                        while (!oSR.EndOfStream)
                        {
                            oError = parseHexFileLine(oSR.ReadLine(), ref bEOF);

                            if (oError != ECommunicationError.OK || bEOF) break;
                        }
                    }
                    catch (System.Exception)
                    {
                        oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                    }

                    oSR.Close();
                    oFS.Close();
                }
                catch (System.Exception)
                {
                    oError = ECommunicationError.FLASHIMAGE_PARSING_ERROR;
                }
            }
            else oError = ECommunicationError.FLASHIMAGE_READ_ERROR;

            return (oError);
        }

        public ECommunicationError readHexFile(string strPath)
        {
            return (readHexFile(strPath, false));
        }

        private ECommunicationError parseHexFileLine(string strHexRecordLine, ref bool bEOF)
        {
            ECommunicationError oError = ECommunicationError.OK;

            byte[] aAdresse = new byte[1];
            byte[] aLaenge = new byte[1];

            if (!strHexRecordLine.StartsWith(":"))
            {
                //Zeile mit nicht-HEX startet mit Semikolon und wird laut Spezifikation ignoriert!
                return (ECommunicationError.OK);
            }

            SCypressDataLine oLine = new SCypressDataLine();
            Byte[] aData = new byte[1];

            // The ':' is removed and the rest is decoded at two characters per byte; a non-hex
            // character makes GetByteArray return -1, and the line then gives
            // IMAGEFILE_READ_ERROR.
            if (GetByteArray(strHexRecordLine.Remove(0, 1), ref aData) < 0)
            {
                return (ECommunicationError.IMAGEFILE_READ_ERROR);
            }

            aLaenge = new Byte[3];
            aAdresse = new Byte[2];

            // Byte 0 and the reversed bytes 1..2 form the three-byte aInfo. Bytes 3..4 give the
            // data length, then come the data bytes, and the last byte is bCS. For
            // ":01003C0002AABBCC", aInfo is {01,3C,00}, Length is 2, aData is {AA,BB} and bCS is
            // CC.
            aLaenge[0] = aData[0];
            Array.Copy(aData, 1, aAdresse, 0, 2);
            Array.Reverse(aAdresse);
            Array.Copy(aAdresse, 0, aLaenge, 1, 2);
            oLine.aInfo = aLaenge;
            aAdresse = new Byte[2];
            Array.Copy(aData, 3, aAdresse, 0, 2);
            Array.Reverse(aAdresse);
            int Length = 0;
            // Reversing the bytes and then calling BitConverter.ToUInt16 reads them big-endian on
            // a little-endian host. A length larger than the bytes left makes Array.Copy throw,
            // which the readers turn into FLASHIMAGE_PARSING_ERROR.
            Length = BitConverter.ToUInt16(aAdresse, 0);
            aLaenge = new Byte[Length];
            Array.Copy(aData, 5, aLaenge, 0, Length);
            oLine.aData = aLaenge;
            // bCS is always the last decoded byte, whatever the length field says.
            oLine.bCS = aData[aData.Length - 1];

            CypressFlashImage.Add(oLine);

            return (oError);
        }

        public EDeviceClasses getSupportedDeviceClasses()
        {
            EDeviceClasses eResult = EDeviceClasses.None;

            if (FlashData != null)
            {
                // Each product entry ORs in the DeviceClass of every supported device whose
                // product type matches, compared as ints. Repeated matches leave the result
                // unchanged, and an empty list gives None.
                foreach (GarroVik.FlashTool.AppHeader.AppInfoHeaderAbstract.clsProductInfoTableEntry oPITE in FlashData.AppHeaderInfoParser.AppInfoHeader.SupportedProductInfoList)
                {
                    GarroVik.Communication.Base.CB.ControlBox.SupportedDevices.ForEach(o =>
                    {
                        if ((int)oPITE.ProductType == (int)o.InternalProductType) eResult = eResult | o.DeviceClass;
                    });
                }
            }

            return (eResult);
        }

        public SolleDex.EFlashImageType getAvailableFlashImageTypes()
        {
            return SolleDex.EFlashImageType.Unknown;
        }

        public override string ToString()
        {
            string strResult = "";

            try
            {
                strResult = strResult + "File Type:\tCypress Image file" + "\r\n\r\n";

                strResult = strResult + "File:\t" + FilePath + "\r\n\r\n";

                // A null AppInfoHeader throws here; the catch then appends a second File line and
                // a fixed note, so the method still returns text.
                strResult = strResult + AppInfoHeader.ToString();
            }
            catch (Exception)
            {
                strResult = strResult + "File:\t\t" + FilePath + "\r\n\r\n";

                strResult = strResult + "No further info available!";
            }

            return (strResult);
        }

        private int GetByteArray(string sHex, ref byte[] aBytes)
        {
            try
            {
                // The array gets one byte per two characters, so "DEAD" gives {DE,AD} and a return
                // value of 2. A non-hex pair makes Convert.ToByte throw, and the method returns
                // -1.
                aBytes = new Byte[(int)Math.Round((double)sHex.Length / 2)];
                for (int i = 0; i < aBytes.Length; i++)
                {
                    aBytes[i] = Convert.ToByte(sHex.Substring(i * 2, 2), 16);
                }
            }
            catch (Exception)
            {
                return -1;
            }
            return aBytes.Length;
        }
    }
}
