using System;
using System.Linq.Expressions;
using System.IO.Compression;
using System.Xml.Serialization;
using System.Globalization;
using System.Windows.Forms;
using System.Threading;
using System.Runtime.InteropServices;
using System.Text;
using System.Management;

namespace GarroVik.Tools2.Utilities
{
    public class clsConvert
    {
            /// <summary>
            /// Reads count bytes from both arrays with no bounds check, so callers must pass a
            /// count both arrays hold.
            /// </summary>
            [DllImport("msvcrt.dll", EntryPoint = "memcmp", CallingConvention = CallingConvention.Cdecl)]
            static extern int memcmp(byte[] b1, byte[] b2, long count);

        /// <summary>Gibt das Ergebnis des String.Split der Versionsinformation zurück.</summary>
        /// <param name="strVersion">der String with der Versionsinformation</param>
        /// <param name="intCount">die Anzahl der zurückzugebenden Unterstrings.
        /// Beträgt der Wert weniger als 2 wird 2 verwendet, ist er größer als 4 wird das Ergebnis auf 4 gecapt</param>
        /// <returns>die gewünschte Version</returns>
        public static Version GetParsedVersion(string strVersion, int intCount)
        {
            // Any failure, such as a null strVersion or a negative part rejected by Version,
            // returns 0.0.0.0.
            try
            {
                string[] sArray = strVersion.Split('.');
                // Clamped to 2..4, the component counts Version accepts in a dotted string.
                if (intCount <= 1) intCount = 2; 
                if (intCount > 4) intCount = 4;
                string[] sVersion = new string[intCount];
                for (int i = 0; i <= intCount - 1; i++)
                {
                    // Missing or non-Int32 parts become 0 and surplus parts are dropped: "7.x"
                    // with 3 gives 7.0.0, "1.2.3.4.5" with 2 gives 1.2.
                    if (sArray.Length - 1 >= i)
                    {
                        try
                        {
                            Int32.Parse(sArray[i]); sVersion[i] = sArray[i];
                        }
                        catch (Exception)
                        { sVersion[i] = 0.ToString(); }
                    }
                    else
                        sVersion[i] = 0.ToString();
                }
                
                return new Version(String.Join(".", sVersion));
            }
            catch (Exception)
            {
                return new Version(0, 0, 0, 0);
            }
        }

        /// <summary>die Methode konvertiert einen Datumsstring von der lokalen Kultur in die Kultur "de-DE"</summary>
        /// <param name="strDateTime">der zu konvertierende Datumsstring</param>
        /// <param name="bShort">soll das Datum im Short-Format zurückgegegeben werden</param>
        /// <param name="bDateTime">soll ein DateTime-Datum zurückgegeben werden</param>
        /// <returns>der kovertierte Datumsstring mit der Kultur "de-DE"</returns>
        public static string ConvertLocalDateTimeToGermanCulture(string strDateTime, bool bShort = false, bool bDateTime = true)
        {
            // Under de-DE the input comes back unchanged, and bShort and bDateTime are ignored.
            if (System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name == "de-DE")
                return strDateTime;
            // bDateTime defaults to true here but to false in ConvertDateTimeToCulture.
            return ConvertDateTimeToCulture(strDateTime, System.Globalization.CultureInfo.CurrentCulture.CompareInfo.Name, "de-DE", bShort, bDateTime);
        }
        /// <summary>die Methode konvertiert einen Datumsstring in einen anderen Datumsstring gemäß einer Input- und Output-Kultur</summary>
        /// <param name="strDateTime">der zu konvertierende Datumsstring</param>
        /// <param name="strNameInputCulture">die Input-Kultur: bsp:"en"</param>
        /// <param name="strNameOutputCulture">die Output-Kultur: bsp:"de-DE"</param>
        /// <param name="bShort">soll das Datum im Short-Format zurückgegegeben werden</param>
        /// <param name="bDateTime">soll ein DateTime-Datum zurückgegeben werden</param>
        /// <returns>der kovertierte Datumsstring</returns>
        public static string ConvertDateTimeToCulture(string strDateTime, string strNameInputCulture, string strNameOutputCulture, bool bShort = false, bool bDateTime = false)
        {
            CultureInfo cultureInput = new CultureInfo(strNameInputCulture);
            CultureInfo newCulture = CultureInfo.CreateSpecificCulture(strNameOutputCulture);
            CultureInfo cultureOld = CultureInfo.CurrentCulture;

            try
            {
                Thread.CurrentThread.CurrentCulture = cultureInput;
                // NoCurrentDateDefault gives a time-only string DateTime's minimum date instead of
                // today.
                DateTime dtDateTime = DateTime.Parse(strDateTime, cultureInput, DateTimeStyles.NoCurrentDateDefault);
                // ToShortDateString, ToShortTimeString and ToString format with the thread's
                // CurrentCulture, hence the switch to the output culture.
                Thread.CurrentThread.CurrentCulture = newCulture;
                // The empty format gives the general date and time, "D" the long date.
                return bShort ? (bDateTime ? dtDateTime.ToShortDateString() + " " + dtDateTime.ToShortTimeString() : dtDateTime.ToShortDateString()) : dtDateTime.ToString(bDateTime ? "" : "D");
            }
            finally
            {
                // Restores the caller's culture even if parsing or formatting throws.
                Thread.CurrentThread.CurrentCulture = cultureOld;
            }
        }
        /// <summary>die Methode konvertiert einen Hex.-Wert string in eine Dezimalzahl</summary>
        /// <param name="hexValue">der umzuwandelnde Hex.-Wert als String</param>
        /// <returns>die Dezimalzahl als Integer</returns>
        public static int HexToDec(String hexValue)
        {
            // No "0x" prefix; at most eight digits, read as two's complement: "FF" gives 255,
            // "FFFFFFFF" gives -1.
            return int.Parse(hexValue, System.Globalization.NumberStyles.HexNumber);
        }
        /// <summary>die Methode konvertiert eine Dezimalzahl in einen Hex.-String</summary>
        /// <param name="decValue">Dezimalzahl</param>
        /// <returns>Hex.-String</returns>
        public static string DecToHex(int decValue)
        {
            // Lower case, no padding; -1 prints as "ffffffff", which HexToDec reads back as -1.
            return string.Format("{0:x}", decValue);
        }
        /// <summary>die Methode konvertiert einen ascii-String in einen Hex.-String</summary>
        /// <param name="asciiString">ascii-String</param>
        /// <returns>Hex.-String</returns>
        public static string ConvertStringToHex(String asciiString)
        {
            String hex = "";
            string aString = asciiString;
            foreach (Char c in aString.ToCharArray())
            {
                int iCharCode = c;
                // At least two lower-case digits per char, 'A' as "41" but U+0100 as "100";
                // ConvertHexToString reads two digits per char, so it reverses only chars up to
                // 0xFF.
                hex += String.Format("{0:x2}", System.Convert.ToUInt32(iCharCode.ToString()));
            }
            return hex;
        }
        /// <summary>die Methode konvertiert einen Hex.-String in einen String</summary>
        /// <param name="sHexValue">Hex.-String</param>
        /// <returns>der konvertierte String</returns>
        public static string ConvertHexToString(string sHexValue)
        {
            String sReturnValue = "";
            // Two hex digits per char, so the length must be even: "4142" gives "AB".
            while (sHexValue.Length > 0)
            {
                sReturnValue += System.Convert.ToChar(System.Convert.ToUInt32(sHexValue.Substring(0, 2), 16)).ToString();
                sHexValue = sHexValue.Substring(2, sHexValue.Length - 2);
            }
            return sReturnValue;
        }
        /// <summary>die Methode konvertiert einen Hex.-String in ein Byte-object</summary>
        /// <param name="str">Hex.-Wert als String</param>
        /// <returns>der konvertierte Wert</returns>
        public static byte[] HexStringToBytes(string str)
        {
            // Needs an even length; case does not matter, so "0aFF" gives {0x0A, 0xFF}.
            byte[] bytes = new byte[str.Length >> 1];

            for (int i = 0; i <= str.Length - 1; i += 2)
            {
                int value1 = "0123456789ABCDEF".IndexOf(char.ToUpperInvariant(str[i]));
                int value2 = "0123456789ABCDEF".IndexOf(char.ToUpperInvariant(str[i + 1]));
                if (value1 == -1 || value2 == -1)
                {
                    throw new ArgumentException("The string contains an invalid digit.", "s");
                }
                bytes[i >> 1] = System.Convert.ToByte((value1 << 4) | value2);
            }
            return bytes;
        }

        /// <summary>die Methode führt eine Exklusiv-Oder-Verknüpfung der sTargetString-Zeichen mit den
        /// sMaskValue-Zeichen aus.</summary>
        /// <param name="sTargetString">der zu ver- bzw. entschlüsselnde String</param>
        /// <param name="sMaskValue">der VR-Key</param>
        /// <returns>der konvertierte String</returns>
        public static string XorString(string sTargetString, string sMaskValue)
        {
            int iCounter = 0;
            string sStringBuilder = "";
            foreach (Char c in sTargetString.ToCharArray())
            {
                sStringBuilder += Char.ToString((char)(Asc(c) ^ Asc(sMaskValue.Substring(iCounter, 1).ToCharArray()[0])));
                // The key index wraps, reusing a two-char key as 1,2,1,2; sMaskValue must not be
                // empty. With all codes below 128, applying the same key twice restores the input.
                iCounter = (iCounter + 1) % sMaskValue.Length; // VR-Key entsprechend schieben
            }
            return sStringBuilder;
        }
        /// <summary>die Methode gibt einen ASCII-Code für ein übergebenes Zeichen zurück</summary>
        /// <param name="c">das das ASCII Zeichen</param>
        /// <returns>der ASCII-Count für das angegebene Zeichen</returns>
        public static int Asc(char c)
        {
            int AscCode = (int)c;
            // From 128 up the code comes from the system ANSI code page: one byte as is, two bytes
            // as lead*256+trail, so 0x82, 0xA0 gives 33440.
            if (AscCode >= 128)
            {
                byte[] TwoBytes = new byte[2];
                if (System.Text.Encoding.Default.GetBytes(new char[] { c }, 0, 1, TwoBytes, 0) == 1)
                    AscCode = TwoBytes[0];
                else
                    AscCode = (0x100 * TwoBytes[0] + TwoBytes[1]);
            }
            return AscCode;
        }
        /// <summary>die Methode gibt ein Zeichen für den übergebenen Charactercount zurück</summary>
        /// <param name="t">der Charactercount</param>
        /// <returns>der ASCII-Count für das angegebene Zeichen</returns>
        private static String Str(int t)
        {
            byte btChar = 0;
            btChar = System.Convert.ToByte(t);
            return System.Text.Encoding.UTF8.GetString(new byte[] { btChar });
        }

        /// <summary>
        /// convert a char to a byte
        /// </summary>
        /// <param name="src">character to convert</param>
        /// <returns>byte</returns>
        public static Byte Asc_ISO8859P1(char src)
        {
            System.Text.Encoding iso = System.Text.Encoding.GetEncoding("iso-8859-1");
            // Latin-1 maps U+0000..U+00FF one-to-one to bytes; other chars become the replacement
            // '?' (0x3F).
            return iso.GetBytes(src.ToString())[0];
        }
        /// <summary>
        /// converts a byte to a char
        /// </summary>
        /// <param name="src">a byte, which contains the character value in iso8859 Western European (Latin-1).</param>
        /// <returns>a char, which contains the same value as a character in Latin-1.</returns>
        public static Char Chr_ISO8859P1(Byte src)
        {
            System.Text.Encoding iso = System.Text.Encoding.GetEncoding("iso-8859-1");
            return iso.GetChars(new Byte[1] { src })[0];
        }

        /// <summary>Die Methode gibt das Zeichen zurück, welches der übergebene Zeichencode enthält</summary>
        /// <param name="CharCode">Ein Int, muss im Bereich 0 - 65535 liegen</param>
        /// <returns>Character - (der Code, der dem aktuellen System-Code entspricht)</returns>
        public static char ChrReshaper(int CharCode)
        {
            // The range admits both signed and unsigned two-byte codes; 0..127 bypasses the code
            // page.
            if (CharCode >= -32768 && CharCode <= 65535)
            {
                if (CharCode >= '\0' && CharCode <= '\u007f')
                {
                    return Convert.ToChar(CharCode);
                }
                else
                {
                    try
                    {
                        System.Text.Encoding LocaleEncoding = System.Text.Encoding.GetEncoding(GetLocaleCodePage());
                        if (LocaleEncoding.IsSingleByte)
                        {
                            // A single-byte code page has no two-byte codes, so only 0..255
                            // passes.
                            if (CharCode < 0 | CharCode > 255)
                            {
                                throw new Exception("VbMakeException 5");
                            }
                        }

                        char[] CharArray = new char[2];
                        byte[] ByteArray = new byte[2];
                        System.Text.Decoder LocaleDeocder = LocaleEncoding.GetDecoder();

                        // Codes up to 255 decode as one byte; larger ones split high byte first,
                        // so 0x8140 becomes 0x81, 0x40. Negative codes use their low 16 bits, so
                        // -32448 yields the same bytes.
                        if (CharCode >= 0 && CharCode <= 255)
                        {
                            //single-byte character
                            ByteArray[0] = checked((byte)(CharCode & 0xff));
                            LocaleDeocder.GetChars(ByteArray, 0, 1, CharArray, 0);
                        }
                        else
                        {
                            //two-byte character
                            ByteArray[0] = checked((byte)((CharCode & 0xff00) >> 8));
                            ByteArray[1] = checked((byte)(CharCode & 0xff));
                            LocaleDeocder.GetChars(ByteArray, 0, 2, CharArray, 0);
                        }

                        return (CharArray[0]);
                    }
                    catch (Exception ex)
                    {
                        throw (ex);
                    }
                }
            }
            else
            {
                throw new ArgumentException("Argument_RangeTwoBytes1/CharCode");
            }
        }

        /// <summary>Die Methode gibt den Zeichencode aus der aktuellen Zeichentabelle mit der der
        /// aktuellen System-Locale für das String-Zeichen wieder</summary>
        /// <param name="String">das zu ermittelndne Zeichen</param>
        /// <returns>Int - (der Code, der dem aktuellen System-Code entspricht)</returns>
        public static int AscReshaper(char String)
        {
            int AscCode = Convert.ToInt32(String);

            if (AscCode < 128)
                return AscCode;
            else
            {
                try
                {
                    // This uses the system ANSI code page, whereas ChrReshaper uses the code page
                    // of the thread's culture.
                    System.Text.Encoding LocaleEncoding = GetFileIOEncoding();
                    char[] CharArray = new char[] { String };
                    byte[] ByteArray;

                    if (LocaleEncoding.IsSingleByte)
                    {
                        byte[] bytesingle = new byte[1];
                        LocaleEncoding.GetBytes(CharArray, 0, 1, bytesingle, 0);
                        return bytesingle[0];
                    }
                    else
                    {
                        //doublebyte-character
                        ByteArray = new byte[2];
                        if (LocaleEncoding.GetBytes(CharArray, 0, 1, ByteArray, 0) == 1)
                        {
                            return ByteArray[0];
                        }
                        else
                        {
                            // The swap makes ToInt16 read the lead byte as the high byte; the
                            // result is signed, so 0x81, 0x40 returns -32448.
                            if (BitConverter.IsLittleEndian)
                            {
                                byte TempByte = ByteArray[0];
                                ByteArray[0] = ByteArray[1];
                                ByteArray[1] = TempByte;
                            }
                            return BitConverter.ToInt16(ByteArray, 0);
                        }
                    }
                }
                catch (Exception ex)
                {
                    throw (ex);
                }
            }
        }
        /// <summary>Die Methode gibt den Zeichencode aus der aktuellen Zeichentabelle mit der der
        /// aktuellen System-Locale für das erste Zeichen in einen String-Argument wieder</summary>
        /// <param name="String">der zu ermittelndne Code für die Zeichen</param>
        /// <returns>Int - (der Code, der dem aktuellen System-Code entspricht)</returns>
        public static int AscReshaper(string String)
        {
            // Only the first char counts; null or empty throws.
            if (String == null || String.Length == 0)
            {
                throw new ArgumentException("Argument_LengthGTZero1/String");
            }
            else
                return AscReshaper(String[0]);
        }

        /// <summary>Die Methode gibt die Codepage (mit Fallbacks) der aktuell eigestellten Locale wieder</summary>
        /// <returns>der String mit der entsprechenden Codepage Encoding-Information</returns>
        internal static System.Text.Encoding GetFileIOEncoding()
        {
            return System.Text.Encoding.Default;
        }

        /// <summary>Die Methode gibt die Codepage (mit Fallbacks) der aktuell eigestellten Locale wieder</summary>
        /// <returns>der String mit der entsprechenden Codepage Encoding-Information</returns>
        internal static int GetLocaleCodePage()
        {
            // Follows the thread's CurrentCulture and so can differ from Encoding.Default.
            return Thread.CurrentThread.CurrentCulture.TextInfo.ANSICodePage;
        }

        /// <summary>Die Methode gibt den Byte-Array als Hex.-String zurück</summary>
        /// <param name="bytes">der zu konvertierende Byte-Array</param>
        /// <returns>der Hex.-String</returns>
        public static string BytesToHexString(byte[] bytes)
        {
            // Two upper-case digits per byte, the format both hex parsers here accept.
            StringBuilder hexString = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
            {
                hexString.AppendFormat("{0:X2}", b);
            }
            return hexString.ToString();
        }

        /// <summary>die Methode überprüft ob 2 Byte-Arrays gleich sind</summary>
        /// <param name="btarFirst">Byte-Array 1</param>
        /// <param name="btarSecond">Byte-Array 2</param>
        /// <returns>true falls gleich sonst false</returns>
        public static bool compareArraysEqual(byte[] btarFirst, byte[] btarSecond)
        {
            return compareArraysEqual(btarFirst, btarSecond, false);
        }

        /// <summary>die Methode überprüft ob 2 Byte-Arrays gleich sind</summary>
        /// <param name="btarFirst">Byte-Array 1</param>
        /// <param name="btarSecond">Byte-Array 2</param>
        /// <param name="bFillLeadingZeros">true falls führende Nullen zum Ausgleich verwendet werden sollen</param>
        /// <returns>true falls gleich sonst false</returns>
        public static bool compareArraysEqual(byte[] btarFirst, byte[] btarSecond, bool bFillLeadingZeros)
        {
            // The same reference, including both null, is equal; one null alone is unequal.
            if (btarFirst == btarSecond)
                return true;

            if (btarFirst == null || btarSecond == null)
                return false;

            //sind beide Arrays ungleich lang?
            if (bFillLeadingZeros)
            {
                // With bFillLeadingZeros the shorter array is copied to the start of a zero-filled
                // array, so the padding goes at the end: {1,2} equals {1,2,0,0}, not {0,0,1,2}.
                if (btarFirst.Length > btarSecond.Length)
                {
                    byte[] btarTemp = btarSecond;
                    btarSecond = new byte[btarFirst.Length];
                    if (btarTemp != null)
                        Array.Copy(btarTemp, btarSecond, Math.Min(btarFirst.Length, btarTemp.Length));
                }
                else if (btarSecond.Length > btarFirst.Length)
                {
                    byte[] btarTemp = btarFirst;
                    btarFirst = new byte[btarSecond.Length];
                    if (btarTemp != null)
                        Array.Copy(btarTemp, btarFirst, Math.Min(btarSecond.Length, btarTemp.Length));
                }
            }
            //jetzt einfach vergleichen...
            if (btarFirst.Length != btarSecond.Length)
                return false;

            for (int iRun = 0, iEnd = btarFirst.Length - 1; iRun <= iEnd; iRun++)
            {
                if (btarFirst[iRun] != btarSecond[iRun])
                    return false;
            }
            return true;
        }

        /// <summary>die Methode entfernt führende und/oder nachfolgende Füllbytes aus einem Byte-Array</summary>
        /// <param name="bytes">der zu kürzende Byte-Array</param>
        /// <param name="bTrimLeadingBytes">true falls führende Füllbytes entfernt werden sollen</param>
        /// <param name="bTrimTrailingBytes">true falls nachfolgende Füllbytes entfernt werden sollen</param>
        /// <param name="bTrimByte">das zu entfernende Füllbyte</param>
        /// <returns>der gekürzte Byte-Array bzw. im Fehlerfall der ursprüngliche</returns>
        public static byte[] TrimByteArray(byte[] bytes, bool bTrimLeadingBytes, bool bTrimTrailingBytes, byte bTrimByte = 0x00)
        {
            int iIndexFirst = 0;
            int iIndexLast = bytes.Length;

            // diese Methoden erledigen die Berechnung der benötigten Indexwerte =>
            iIndexFirst = Array.FindIndex(bytes, (byte b) => { return b != bTrimByte; });
            iIndexLast = Array.FindLastIndex(bytes, (byte b) => { return b != bTrimByte; });

            // Any exception here leaves bytes as passed in.
            try
            {
                // With trim byte 0 and both flags, {0,0,5,6,0} gives first 2, last 3, length 5-2-1
                // = 2, result {5,6}; trimming only leading bytes gives {5,6,0}.
                byte[] result = new byte[bytes.Length - (bTrimLeadingBytes ? iIndexFirst : 0) - (bTrimTrailingBytes ? (bytes.Length - iIndexLast - 1) : 0)];
                // If nothing is trimmed, the same array instance is returned.
                if (result.Length != bytes.Length)
                {
                    Array.Copy(bytes, bTrimLeadingBytes ? iIndexFirst : 0, result, 0, result.Length);
                    bytes = result;
                }
            }
            catch (Exception) // falls Exception --> return das alte... 
            {
            }

            return bytes;
        }


        public static byte[] HexStringToByteArrayFast(string hex)
        {
            if (hex.Length % 2 == 1)
                throw new Exception("The binary key cannot have an odd number of digits");

            byte[] arr = new byte[hex.Length >> 1];

            for (int i = 0; i < hex.Length >> 1; ++i)
                arr[i] = (byte)((GetHexVal(hex[i << 1]) << 4) + (GetHexVal(hex[(i << 1) + 1])));

            return arr;
        }
        private static int GetHexVal(char hex)
        {
            // Expects '0'..'9' or 'A'..'F' as BytesToHexString writes them: digits lie below ':'
            // and lose 48, letters lose 55, so 'C' (67) gives 12.
            return hex - ((hex < ':') ? 48 : 55);
        }

        /// <summary>die Methode prüft auf Byte-Gleichheit zweier Arrays
        /// <remarks>schneller als eigene Methode!</remarks></summary>
        /// <param name="b1">Array 1</param>
        /// <param name="b2">Array 2</param>
        public static bool CompareArraysEqualFast(byte[] b1, byte[] b2)
        {
            // Checking lengths first keeps memcmp inside both arrays; two empty arrays compare
            // equal.
            if (b1.Length != b2.Length) return false;
            return memcmp(b1, b2, b1.Length) == 0;
        }

        /// <summary>
        /// Scales by powers of 1000, keeps the sign and shows at most one decimal: under en-US 1500
        /// gives "1.5 KB", -2500000 gives "-2.5 MB".
        /// </summary>
        public static string FormatByteSizeDeltas(long size, IFormatProvider formatProvider = null)
        {
            String[] sizes = { "B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"
                         };
            // Zero is handled apart since Math.Log of 0 is negative infinity, which yields no unit
            // index.
            if (size == 0)
            {
                if (formatProvider != null)
                {
                    return size.ToString("N0", formatProvider) + " " + sizes[0];
                }
                else
                    return String.Format("{0}{1:0.#} {2}", null, 0, sizes[0]);

            }

            // get absolute value
            var absSize = Math.Abs((double)size);

            // identify unit
            var order = (int)Math.Log(absSize, 1000);
            if (order >= sizes.Length)
                order = sizes.Length - 1;

            // get adaptive value and format it
            var adaptiveSize = absSize / (Math.Pow(1000, order));

            if (formatProvider != null)
            {
                // A null first argument formats as empty, so only negative sizes get a prefix.
                return String.Format(formatProvider, "{0}{1:0.#} {2}", (size < 0 ? "-" : null), adaptiveSize, sizes[order]);
            }
            else
                return String.Format("{0}{1:0.#} {2}", (size < 0 ? "-" : null), adaptiveSize, sizes[order]);
        }

        /// <summary>
        /// Scales by 1024 with integer division, so 1536 gives "1 KB" and 1048575 "1023 KB";
        /// negative sizes stay in bytes, as in "-2048 B".
        /// </summary>
        public static string FormatByteSize(long size, IFormatProvider formatProvider = null)
        {
            String[] sizes = { "B", "KB", "MB", "GB", "TB", "PB", "EB", "ZB", "YB"
                         };
            int order = 0;
            while (size >= 1024 && order < sizes.Length - 1)
            {
                order++;
                size = size / 1024;
            }

            if (formatProvider != null)
            {
                return size.ToString("N0", formatProvider) + " " + sizes[order];
            }
            else
                return String.Format("{0} {1}", size, sizes[order]);
        }

    }
}
