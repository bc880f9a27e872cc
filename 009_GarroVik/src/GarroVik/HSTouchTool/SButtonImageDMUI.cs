/*
 * Builds and parses the byte image of a touch handset's parameters. SGestureArea and the three
 * timeout and threshold classes each flatten to a fixed run of bytes or 16-bit words.
 * SButtonImageDMUI.GetByteStream joins them behind a header and the button list and ends with an
 * XOR checksum. SetFromByteStream walks the same layout with one running offset, parses everything
 * into locals, checks the checksum and only then assigns the fields. Writer and reader must keep
 * the same field order, so a change to one needs the same change in the other. IsValid and Compare
 * build the full stream again on each call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// One gesture area of the TOUCH_UI handset: a rectangle on the 0..255 panel plus the
    /// sensitivity values of the gesture detection.
    /// </summary>
    public class SGestureArea
    {
        public byte MinimalNumOfSamples;
        public byte FinishTimeoutInMs;
        public byte RequiredTotalDistance;
        public byte MaxChangeBetweenMeasurements;
        /// <summary>
        /// Only the constructor orders the corners; fields set directly are written as they stand.
        /// </summary>
        public byte X1;
        public byte Y1;
        public byte X2;
        public byte Y2;

        /// <summary>
        /// Leaves every value at zero.
        /// </summary>
        public SGestureArea() { }

        public SGestureArea(byte minimalNumOfSamples, byte finishTimeoutInMs, byte requiredTotalDistance, byte maxChangeBetweenMeasurements,
                            byte x1, byte y1, byte x2, byte y2)
        {
            MinimalNumOfSamples = minimalNumOfSamples;
            FinishTimeoutInMs = finishTimeoutInMs;
            RequiredTotalDistance = requiredTotalDistance;
            MaxChangeBetweenMeasurements = maxChangeBetweenMeasurements;
            // The first corner becomes the upper left, as in SButton.
            if (x1 <= x2) { X1 = x1; X2 = x2; } else { X1 = x2; X2 = x1; }
            if (y1 <= y2) { Y1 = y1; Y2 = y2; } else { Y1 = y2; Y2 = y1; }
        }

        /// <summary>
        /// True, if corners and sensitivity values are the same.
        /// </summary>
        public bool IsEqual(SGestureArea obj)
        {
            // Compares the serialised bytes, so two areas are equal exactly when all eight fields
            // match; a null argument gives false.
            return (obj != null) && GetByteStream().SequenceEqual(obj.GetByteStream());
        }

        /// <summary>
        /// 8 bytes: the four sensitivity values, then X1, Y1, X2, Y2.
        /// </summary>
        public byte[] GetByteStream()
        {
            // The reader passes these bytes to the eight-argument constructor in this same order,
            // so the two must stay aligned.
            return new byte[] { MinimalNumOfSamples, FinishTimeoutInMs, RequiredTotalDistance, MaxChangeBetweenMeasurements, X1, Y1, X2, Y2 };
        }

        public override string ToString()
        {
            // E.g. "Gesture [10,20] .. [200,60] (5/30/40/8)".
            return "Gesture [" + X1 + "," + Y1 + "] .. [" + X2 + "," + Y2 + "] (" + MinimalNumOfSamples + "/" + FinishTimeoutInMs + "/" + RequiredTotalDistance + "/" + MaxChangeBetweenMeasurements + ")";
        }
    }

    /// <summary>
    /// Activity timeouts of the TOUCH_UI handset, one 16-bit value each.
    /// </summary>
    public class SActivityTimeout
    {
        public ushort Boot;
        public ushort KeyPressed;
        public ushort UART_LIN_Comm;
        public ushort Awaken_LIN;
        public ushort Awaken_UART;
        public ushort CapSense;
        public ushort ShowingUI;

        public SActivityTimeout() { }

        public SActivityTimeout(ushort boot, ushort keyPressed, ushort uartLinComm, ushort awakenLIN, ushort awakenUART, ushort capSense, ushort showingUI)
        {
            Boot = boot;
            KeyPressed = keyPressed;
            UART_LIN_Comm = uartLinComm;
            Awaken_LIN = awakenLIN;
            Awaken_UART = awakenUART;
            CapSense = capSense;
            ShowingUI = showingUI;
        }

        /// <summary>
        /// Array order is the order in the image: the writer emits these seven words first and the
        /// reader maps w[0]..w[6] back in this order. A new array is built on each access.
        /// </summary>
        internal ushort[] Values { get { return new ushort[] { Boot, KeyPressed, UART_LIN_Comm, Awaken_LIN, Awaken_UART, CapSense, ShowingUI }; } }
    }

    /// <summary>
    /// Keyboard timeouts of the TOUCH_UI handset, one 16-bit value each.
    /// </summary>
    public class SKeyboardTimeout
    {
        public ushort MultiClick;
        public ushort LongClick;
        public ushort TouchHovering;
        public ushort MicroSwitchTouchAllowed;

        public SKeyboardTimeout() { }

        public SKeyboardTimeout(ushort multiClick, ushort longClick, ushort touchHovering, ushort microSwitchTouchAllowed)
        {
            MultiClick = multiClick;
            LongClick = longClick;
            TouchHovering = touchHovering;
            MicroSwitchTouchAllowed = microSwitchTouchAllowed;
        }

        /// <summary>
        /// Written after the activity timeouts; the reader takes them from w[7]..w[10] in this
        /// order.
        /// </summary>
        internal ushort[] Values { get { return new ushort[] { MultiClick, LongClick, TouchHovering, MicroSwitchTouchAllowed }; } }
    }

    /// <summary>
    /// Noise thresholds of the two capsense widgets (big widget 0, small widget 1) at 750 and
    /// 1000 kHz.
    /// </summary>
    public class SNoiseThreshold
    {
        public ushort Widget0Big_750kHz;
        public ushort Widget1Small_750kHz;
        public ushort Widget0Big_1000kHz;
        public ushort Widget1Small_1000kHz;

        public SNoiseThreshold() { }

        public SNoiseThreshold(ushort widget0Big_750kHz, ushort widget1Small_750kHz, ushort widget0Big_1000kHz, ushort widget1Small_1000kHz)
        {
            Widget0Big_750kHz = widget0Big_750kHz;
            Widget1Small_750kHz = widget1Small_750kHz;
            Widget0Big_1000kHz = widget0Big_1000kHz;
            Widget1Small_1000kHz = widget1Small_1000kHz;
        }

        /// <summary>
        /// Written after the three LED bytes, each as two bytes in this order, and read back into
        /// n[0]..n[3].
        /// </summary>
        internal ushort[] Values { get { return new ushort[] { Widget0Big_750kHz, Widget1Small_750kHz, Widget0Big_1000kHz, Widget1Small_1000kHz }; } }
    }

    /// <summary>
    /// Parameter image of the TOUCH_UI (DMUIC) handset. Unlike SButtonImage each button carries
    /// its own key code, and the image adds gesture areas, timeouts, LED, noise, capsense and
    /// correction-factor settings plus who saved it when.
    /// </summary>
    public class SButtonImageDMUI : SButtonImageAbstract
    {
        /// <summary>
        /// The handset reserves 512 bytes for the image; the rest is padding.
        /// </summary>
        public const int C_MAX_IMAGE_SIZE = 512;
        /// <summary>
        /// First byte of the image; SetFromByteStream rejects any stream that does not start with
        /// it.
        /// </summary>
        public const byte C_MAGIC_NUMBER = 0xD1;

        /// <summary>
        /// Structure versions this tool writes and reads, newest (the default) first.
        /// </summary>
        public static readonly Version[] SupportedStructureVersions = { new Version(2, 2, 0), new Version(2, 1, 0), new Version(1, 7, 0), new Version(1, 5, 0) };

        /// <summary>
        /// Written as a single byte right after the version bytes.
        /// </summary>
        public EnDMUIHSTouchType DeviceType;
        /// <summary>
        /// Stored as bit 0 of the flags byte; the writer stores 0 or 1, and the reader ignores the
        /// other bits.
        /// </summary>
        public bool KeyLock;
        public SActivityTimeout ActivityTimeout = new SActivityTimeout();
        public SKeyboardTimeout KeyboardTimeout = new SKeyboardTimeout();
        public ushort VirtualSKeyTimeout;
        public ushort VirtualEnduranceKeyTimeout;
        public byte LEDIntensityInPercent;
        public byte LEDIntensityBoostInPercent;
        public byte LedInitialIntensity;
        public SNoiseThreshold NoiseThreshold = new SNoiseThreshold();
        public SCapsenseKeyboardSettings CapsenseKeyboardSettings = new SCapsenseKeyboardSettings();
        /// <summary>
        /// Always written as 3x13 bytes: missing cells are written as 0, extra cells are dropped,
        /// and a null matrix gives 39 zeros. The reader always returns a 3x13 matrix.
        /// </summary>
        public byte[,] CorrectionFactorsWidget0 = new byte[3, 13];
        /// <summary>
        /// Same as widget 0 but 5x11, so 55 bytes.
        /// </summary>
        public byte[,] CorrectionFactorsWidget1 = new byte[5, 11];
        /// <summary>
        /// A null list is written as zero gestures.
        /// </summary>
        public List<SGestureArea> GestureArea = new List<SGestureArea>();
        /// <summary>
        /// Written as a length byte followed by ASCII, so at most 255 characters are kept.
        /// </summary>
        public string ParametrizationUserInfo = "";
        public string ParametrizationDateTime = "";

        public SButtonImageDMUI()
        {
            // A new image starts at the newest supported version.
            _structureVersion = SupportedStructureVersions[0];
        }

        protected override int MaxImageSize { get { return C_MAX_IMAGE_SIZE; } }

        public override bool IsValid
        {
            // The limit includes every byte of the stream. With 10 buttons, 2 gestures, an
            // 8-character user and a 19-character date, the size is 164 fixed bytes + 50 + 16 + 8
            // + 19 = 257, which is within 512.
            get { return HasButtonElements && GetByteStream().Length <= MaxImageSize; }
        }

        public override int Compare(object x, object y)
        {
            try
            {
                // Not a sort order: 0 means the two streams are byte-identical and 1 means they
                // differ. Another type or a failed build gives -1.
                if (!(x is SButtonImageDMUI) || !(y is SButtonImageDMUI)) { return -1; }
                return BytesToHexString(((SButtonImageDMUI)x).GetByteStream()) == BytesToHexString(((SButtonImageDMUI)y).GetByteStream()) ? 0 : 1;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        /// <summary>
        /// Layout: magic, version (major, minor, build), device type, flags (bit 0 KeyLock),
        /// button count and 5 bytes per button (key, X1, Y1, X2, Y2), gesture count and 8 bytes
        /// per gesture, 7 activity and 4 keyboard timeouts, the two virtual key timeouts (16 bit,
        /// low byte first), 3 LED bytes, 4 noise thresholds, 22 capsense bytes, 3x13 and 5x11
        /// correction factors, user info and date (length byte + ASCII), XOR checksum.
        /// </summary>
        public override byte[] GetByteStream()
        {
            List<byte> lst = new List<byte>();
            lst.Add(C_MAGIC_NUMBER);
            lst.Add((byte)StructureVersion.Major);
            lst.Add((byte)StructureVersion.Minor);
            // A Version created with two parts has Build -1, so Max maps that case to 0 before the
            // cast.
            lst.Add((byte)Math.Max(StructureVersion.Build, 0));
            lst.Add((byte)DeviceType);
            // Convert.ToByte gives 1 for true and 0 for false.
            lst.Add(Convert.ToByte(KeyLock));
            List<SButton> lstButtons = GetButtonsAsList();
            // The count is one byte, so a list of more than 255 buttons would wrap. The reader
            // expects 5 bytes for each button: the key followed by X1, Y1, X2, Y2.
            lst.Add((byte)lstButtons.Count);
            foreach (SButton oButton in lstButtons) { lst.AddRange(oButton.GetByteStream(EnDeviceFamily.TOUCH_UI)); }
            List<SGestureArea> lstGestures = GestureArea ?? new List<SGestureArea>();
            lst.Add((byte)lstGestures.Count);
            foreach (SGestureArea oGesture in lstGestures) { lst.AddRange(oGesture.GetByteStream()); }
            // These 13 words are read back as w[0]..w[12], in this order.
            List<ushort> lstWords = new List<ushort>();
            lstWords.AddRange(ActivityTimeout.Values);
            lstWords.AddRange(KeyboardTimeout.Values);
            lstWords.Add(VirtualSKeyTimeout);
            lstWords.Add(VirtualEnduranceKeyTimeout);
            // BitConverter writes each word as two bytes in machine order. The reader decodes them
            // with BitConverter as well, so both sides match on the same platform.
            foreach (ushort w in lstWords) { lst.AddRange(BitConverter.GetBytes(w)); }
            lst.Add(LEDIntensityInPercent);
            lst.Add(LEDIntensityBoostInPercent);
            lst.Add(LedInitialIntensity);
            foreach (ushort w in NoiseThreshold.Values) { lst.AddRange(BitConverter.GetBytes(w)); }
            // The reader takes exactly 22 bytes here, so this stream must have that length.
            lst.AddRange(CapsenseKeyboardSettings.GetByteStream());
            AddMatrix(lst, CorrectionFactorsWidget0, 3, 13);
            AddMatrix(lst, CorrectionFactorsWidget1, 5, 11);
            AddString(lst, ParametrizationUserInfo);
            AddString(lst, ParametrizationDateTime);
            // The XOR covers every byte before the checksum. For example, the bytes D1 02 02 would
            // give D1.
            byte bChkSum = 0;
            foreach (byte b in lst) { bChkSum ^= b; }
            lst.Add(bChkSum);
            return lst.ToArray();
        }

        /// <summary>
        /// Fills missing cells with 0, so the matrix always takes rows*cols bytes.
        /// </summary>
        private static void AddMatrix(List<byte> lst, byte[,] matrix, int rows, int cols)
        {
            for (int r = 0; r < rows; r++)
                for (int c = 0; c < cols; c++)
                    lst.Add((matrix != null && r < matrix.GetLength(0) && c < matrix.GetLength(1)) ? matrix[r, c] : (byte)0);
        }

        private static void AddString(List<byte> lst, string s)
        {
            // Encoding.ASCII turns each non-ASCII character into '?', so text outside ASCII does
            // not survive the round trip.
            byte[] ab = Encoding.ASCII.GetBytes(s ?? "");
            // Keeps the length byte and the written text at the same length even when the text is
            // longer than 255 bytes.
            lst.Add((byte)Math.Min(ab.Length, byte.MaxValue));
            for (int i = 0; i < ab.Length && i < byte.MaxValue; i++) { lst.Add(ab[i]); }
        }

        /// <summary>
        /// Reads the layout GetByteStream writes; bytes after the checksum (the padding of a
        /// 512-byte read) are ignored. Buttons are cleared first; the other values change only
        /// when the whole image is valid.
        /// </summary>
        public override bool SetFromByteStream(byte[] oByteStream)
        {
            ClearButtons();
            try
            {
                // Anything without the magic byte is rejected before any field is read.
                if (oByteStream == null || oByteStream.Length == 0 || oByteStream[0] != C_MAGIC_NUMBER) { return false; }
                int p = 1;
                // Every version is read as three bytes, so the major, minor and build bytes
                // written above come back with Build set.
                Version version = new Version(oByteStream[p], oByteStream[p + 1], oByteStream[p + 2]);
                p += 3;
                // Parsed values go into locals first; the fields are assigned only after the
                // checksum passes.
                EnDMUIHSTouchType deviceType = (EnDMUIHSTouchType)oByteStream[p++];
                bool bKeyLock = (oByteStream[p++] & 0x01) != 0;
                List<SButton> lstButtons = new List<SButton>();
                int iButtons = oByteStream[p++];
                // Each button takes 5 bytes, so p ends right after the last button and points at
                // the gesture count.
                for (int i = 0; i < iButtons; i++, p += 5)
                {
                    lstButtons.Add(new SButton((EnKey)oByteStream[p], oByteStream[p + 1], oByteStream[p + 2], oByteStream[p + 3], oByteStream[p + 4]));
                }
                List<SGestureArea> lstGestures = new List<SGestureArea>();
                int iGestures = oByteStream[p++];
                // Each gesture takes 8 bytes, and the constructor orders its corners.
                for (int i = 0; i < iGestures; i++, p += 8)
                {
                    lstGestures.Add(new SGestureArea(oByteStream[p], oByteStream[p + 1], oByteStream[p + 2], oByteStream[p + 3],
                                                     oByteStream[p + 4], oByteStream[p + 5], oByteStream[p + 6], oByteStream[p + 7]));
                }
                // 13 words: the 7 activity timeouts, then the 4 keyboard timeouts, then the S-key
                // and endurance-key timeouts.
                ushort[] w = new ushort[13];
                for (int i = 0; i < w.Length; i++, p += 2) { w[i] = BitConverter.ToUInt16(oByteStream, p); }
                byte bLED = oByteStream[p], bLEDBoost = oByteStream[p + 1], bLEDInitial = oByteStream[p + 2];
                p += 3;
                ushort[] n = new ushort[4];
                for (int i = 0; i < n.Length; i++, p += 2) { n[i] = BitConverter.ToUInt16(oByteStream, p); }
                // Bytes 0 to 15 are single values, some read as flags where any nonzero byte is
                // true. Bytes 16 to 19 hold a 32-bit value, byte 20 the noise strategy and byte 21
                // a flag: 22 bytes in total.
                SCapsenseKeyboardSettings cs = new SCapsenseKeyboardSettings(oByteStream[p], oByteStream[p + 1], oByteStream[p + 2], oByteStream[p + 3],
                    oByteStream[p + 4], oByteStream[p + 5], oByteStream[p + 6], oByteStream[p + 7], oByteStream[p + 8] != 0, oByteStream[p + 9] != 0,
                    oByteStream[p + 10], oByteStream[p + 11], oByteStream[p + 12] != 0, oByteStream[p + 13] != 0, oByteStream[p + 14], oByteStream[p + 15],
                    BitConverter.ToUInt32(oByteStream, p + 16), (SCapsenseKeyboardSettings.ENoiseStrategy)oByteStream[p + 20], oByteStream[p + 21] != 0);
                p += 22;
                byte[,] corr0 = ReadMatrix(oByteStream, ref p, 3, 13);
                byte[,] corr1 = ReadMatrix(oByteStream, ref p, 5, 11);
                string sUser = ReadString(oByteStream, ref p);
                string sDate = ReadString(oByteStream, ref p);
                byte bChkSum = 0;
                // p now points at the checksum byte, so this XOR covers exactly what the writer's
                // XOR covered. Any bytes after p, such as padding, are not checked.
                for (int i = 0; i < p; i++) { bChkSum ^= oByteStream[i]; }
                if (oByteStream[p] != bChkSum) { return false; }

                // Reached only when the checksum matches, so the fields are never left partly
                // updated.
                _structureVersion = version;
                DeviceType = deviceType;
                KeyLock = bKeyLock;
                // The buttons were cleared at the start of the method, so this adds to an empty
                // set.
                Add(lstButtons);
                GestureArea = lstGestures;
                ActivityTimeout = new SActivityTimeout(w[0], w[1], w[2], w[3], w[4], w[5], w[6]);
                KeyboardTimeout = new SKeyboardTimeout(w[7], w[8], w[9], w[10]);
                VirtualSKeyTimeout = w[11];
                VirtualEnduranceKeyTimeout = w[12];
                LEDIntensityInPercent = bLED;
                LEDIntensityBoostInPercent = bLEDBoost;
                LedInitialIntensity = bLEDInitial;
                NoiseThreshold = new SNoiseThreshold(n[0], n[1], n[2], n[3]);
                CapsenseKeyboardSettings = cs;
                CorrectionFactorsWidget0 = corr0;
                CorrectionFactorsWidget1 = corr1;
                ParametrizationUserInfo = sUser;
                ParametrizationDateTime = sDate;
                return true;
            }
            catch (Exception)
            {
                // A truncated stream runs past its end and is rejected.
                return false;
            }
        }

        /// <summary>
        /// Reads past the end of the array throw, and SetFromByteStream catches the exception and
        /// returns false.
        /// </summary>
        private static byte[,] ReadMatrix(byte[] ab, ref int p, int rows, int cols)
        {
            byte[,] m = new byte[rows, cols];
            for (int r = 0; r < rows; r++)
                for (int c = 0; c < cols; c++)
                    m[r, c] = ab[p++];
            return m;
        }

        /// <summary>
        /// The length byte comes first. For example, a length of 5 reads the next five bytes as the
        /// string and moves p by 6 in total. A length that runs past the end of the array throws,
        /// and the caller rejects the stream.
        /// </summary>
        private static string ReadString(byte[] ab, ref int p)
        {
            int iLen = ab[p++];
            string s = Encoding.ASCII.GetString(ab, p, iLen);
            p += iLen;
            return s;
        }
    }
}
