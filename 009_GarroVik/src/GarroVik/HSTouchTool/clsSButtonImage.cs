using System;
using System.Collections;
using System.Collections.Generic;
using GarroVik.Communication.UART.Accessory;
using System.Text;

namespace GarroVik.HSTouchTool
{
    /// <summary>
    /// Base for parameter images: keeps buttons grouped by key code and handles hex export and
    /// import, while derived classes define the byte layout.
    /// </summary>
    abstract public class SButtonImageAbstract : IComparable, IComparer
    {
        protected Version _structureVersion;

        /// <summary>
        /// Max. length the image can have in bytes
        /// </summary>
        abstract protected int MaxImageSize { get; }
 
        /// <summary>
        /// Convert this structure in a byte stream
        /// </summary>
        /// <returns>Byte stream that represents this structure</returns>
        abstract public byte[] GetByteStream();

        /// <summary>
        /// True, if a valid parameters are in this structure
        /// </summary>
        /// <returns>True, if a valid parameters are in this structure, otherwise false</returns>
        abstract public bool IsValid { get; }

        /// <summary>
        /// Returns the version of the structure
        /// </summary>
        virtual public Version StructureVersion
        {
            // Never returns null; an unset version reads as 0.0.0.
            get { return (_structureVersion == null) ? new Version(0, 0, 0) : _structureVersion; }
            set { _structureVersion = value; }
        }

        /// <summary>
        /// Fill structure values from a byte array
        /// </summary>
        /// <param name="oByteStream">Bytes from which the structure values are to be transferred</param>
        /// <returns>True, if the transfer was successful, otherwise false</returns>
        abstract public bool SetFromByteStream(byte[] oByteStream);

        Dictionary<EnKey, List<SButton>> oButtonDictionary;
        /// <summary>
        /// Gets the buttons as a dictionary.
        /// </summary>
        public Dictionary<EnKey, List<SButton>> ButtonDictionary
        {
            get
            {
                // Created on first access, so ButtonDictionary never returns null.
                if (oButtonDictionary == null) { oButtonDictionary = new Dictionary<EnKey, List<SButton>>(); }
                return oButtonDictionary;
            }
        }

        /// <summary>
        /// Gets the buttons as a list.
        /// </summary>
        /// <returns>list of all buttons</returns>
        public List<SButton> GetButtonsAsList()
        {
            List<SButton> lstList = new List<SButton>();
            if (ButtonDictionary != null)
            {
                foreach (KeyValuePair<EnKey, List<SButton>> oKeyValuePair in ButtonDictionary)
                {
                    foreach (SButton oButton in oKeyValuePair.Value) { lstList.Add(oButton); }
                }
            }
            return lstList;
        }

        /// <summary>
        /// Gets a value indicating whether this instance has button elements.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance has button elements; otherwise, <c>false</c>.
        /// </value>
        public bool HasButtonElements { get { return GetButtonsAsList().Count > 0; } }

        /// <summary>
        /// Gets the button elements count.
        /// </summary>
        /// <returns>number of buttons</returns>
        public int GetButtonElementsCount() { return GetButtonsAsList().Count; }

        /// <summary>
        /// Modifies the specified old button.
        /// </summary>
        /// <param name="oOldButton">The old button.</param>
        /// <param name="oNewButton">The new button.</param>
        public void Modify(SButton oOldButton, SButton oNewButton)
        {
            // If the new button has a different key it moves to that key's list; removing first
            // also drops the old key when its list empties.
            Remove(oOldButton);
            Add(oNewButton);
        }
        /// <summary>
        /// Adds a specified button.
        /// </summary>
        /// <param name="oButton">The button.</param>
        public void Add(SButton oButton)
        {
            if (!ButtonDictionary.ContainsKey(oButton.Key)) { ButtonDictionary.Add(oButton.Key, new List<SButton>()); }
            // SButton does not override Equals, so Contains matches the same instance only; an
            // equal copy is added as a second button.
            if (!ButtonDictionary[oButton.Key].Contains(oButton)) { ButtonDictionary[oButton.Key].Add(oButton); }
        }
        /// <summary>
        /// Removes the specified button.
        /// </summary>
        /// <param name="oButton">The button.</param>
        public void Remove(SButton oButton)
        {
            if (ButtonDictionary.ContainsKey(oButton.Key) && ButtonDictionary[oButton.Key].Contains(oButton))
            {
                ButtonDictionary[oButton.Key].Remove(oButton);
            }
            // An emptied key is dropped so the key count in the image counts only keys that have
            // buttons.
            if (ButtonDictionary.ContainsKey(oButton.Key) && ButtonDictionary[oButton.Key].Count == 0)
            {
                ButtonDictionary.Remove(oButton.Key);
            }
        }
        /// <summary>
        /// Determines whether the specified button is contained.
        /// </summary>
        /// <param name="oButton">The button.</param>
        /// <returns>
        ///   <c>true</c> if [contains] [the specified button]; otherwise, <c>false</c>.
        /// </returns>
        public bool Contains(SButton oButton)
        {
            return ButtonDictionary.ContainsKey(oButton.Key) && ButtonDictionary[oButton.Key].Contains(oButton);
        }
        /// <summary>
        /// Adds the specified list of buttons.
        /// </summary>
        /// <param name="lstButtons">The list of buttons.</param>
        public void Add(List<SButton> lstButtons) { foreach (SButton oButton in lstButtons) { Add(oButton); } }
        /// <summary>
        /// Clears the list of buttons.
        /// </summary>
        public void ClearButtons() { oButtonDictionary = new Dictionary<EnKey, List<SButton>>(); }

        /// <summary>
        /// Exports the button definition.
        /// </summary>
        /// <returns>string in hex format</returns>
        public string Export()
        {
            // BitConverter gives "CA-02-..."; removing the dashes yields uppercase pairs such as
            // "CA02".
            return BitConverter.ToString(GetByteStream()).Replace("-", "");
        }

        /// <summary>
        /// Imports the button definition.
        /// </summary>
        /// <param name="sHexString">string in hex format</param>
        /// <returns>True, if the button definition was sucessfully transfered from the hex string, otherwise false</returns>
        public bool Import(string sHexString)
        {
            // If the hex conversion throws, the current contents stay as they were; once
            // SetFromByteStream runs, the buttons are cleared even when it fails.
            bool bReturn = false;
            try
            {
                bReturn = SetFromByteStream(HexStringToByteArrayFast(sHexString));
            }
            catch (Exception)
            {
                bReturn = false;
            }
            return bReturn;
        }

        /// <summary>
        /// Converts a hex string to a byte array
        /// </summary>
        /// <param name="hex">hex value in hex representation</param>
        /// <returns>byte array</returns>
        static public byte[] HexStringToByteArrayFast(string hex)
        {
            if (hex.Length % 2 == 1) { throw new Exception("The binary key cannot have an odd number of digits"); }
            byte[] arr = new byte[hex.Length >> 1];
            // Each pair is high nibble then low nibble, e.g. "CA" gives (12 << 4) + 10 = 202.
            for (int i = 0; i < hex.Length >> 1; ++i) { arr[i] = (byte)((GetHexVal(hex[i << 1]) << 4) + (GetHexVal(hex[(i << 1) + 1]))); }
            return arr;
        }
        /// <summary>
        /// Helper for HexStringToByteArrayFast
        /// </summary>
        /// <param name="hex">Value in hex representation</param>
        /// <returns>Equivalent value decimal</returns>
        static private int GetHexVal(char hex)
        {
            // Characters below 58 are digits and subtract 48; letters subtract 55 so 'A' gives 10.
            // Only uppercase letters map to 10..15, matching the output of Export.
            return (hex - ((hex < 58) ? 48 : 55));
        }

        /// <summary>
        /// Compares the current object with another object of the same type.
        /// </summary>
        /// <param name="obj">An object to compare with this object.</param>
        /// <returns>A 32-bit signed integer that indicates the relative order of the objects being compared.</returns>
        public int CompareTo(object obj) { return Compare(this, obj); }
        /// <summary>
        /// Comparison of the two objects
        /// </summary>
        /// <param name="x">first object</param>
        /// <param name="y">second object</param>
        /// <returns>0, if of the same type otherwise 1</returns>
        public abstract int Compare(Object x, Object y);
        /// <summary>
        /// Byte to string
        /// </summary>
        /// <param name="bytes">array of bytes</param>
        /// <returns>string generated by the array of bytes</returns>
        public static string BytesToHexString(byte[] bytes)
        {
            // Two characters per byte, the same uppercase format as Export.
            StringBuilder builder = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
                builder.AppendFormat("{0:X2}", b);
            return builder.ToString();
        }

    }

    /// <summary>
    /// A rectangle of grid cells for one key code; the constructors keep X1 &lt;= X2 and Y1 &lt;=
    /// Y2.
    /// </summary>
    public class SButton : ICloneable, IComparable<SButton>
    {
        /// <summary>
        /// Logical key code value.
        /// </summary>
        public EnKey Key;
        /// <summary>
        /// Left column of this logical key in the definition sheet.
        /// </summary>
        public byte X1;
        /// <summary>
        /// Upper row of this logical key in the definition sheet.
        /// </summary>
        public byte Y1;
        /// <summary>
        /// Right column of this logical key in the definition sheet.
        /// </summary>
        public byte X2;
        /// <summary>
        /// Lower row of this logical key in the definition sheet.
        /// </summary>
        public byte Y2;
        public Object Tag;

        /// <summary>
        /// Initializes a new instance of the <see cref="SButton"/> class.
        /// </summary>
        public SButton()
        {
            // ARROW_UP with all coordinates 0 is the state IsEmpty reports as empty.
            Key = EnKey.ARROW_UP;
            X1 = 0;
            Y1 = 0;
            X2 = 0;
            Y2 = 0;
            Tag = null;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SButton"/> class.
        /// </summary>
        /// <param name="oKey">The key.</param>
        /// <param name="bX1">The upper left x coordinate.</param>
        /// <param name="bY1">The upper left y cordinate.</param>
        /// <param name="bX2">The lower right x cordinate.</param>
        /// <param name="bY2">The lower right y coordinate.</param>
        public SButton(EnKey oKey, byte bX1, byte bY1, byte bX2, byte bY2)
        {
            Key = oKey;
            // The first corner becomes the upper left, e.g. (5, 2, 1, 7) is stored as X1=1, Y1=2,
            // X2=5, Y2=7.
            if (bX1 <= bX2) { X1 = bX1; X2 = bX2; } else { X1 = bX2; X2 = bX1; }
            if (bY1 <= bY2) { Y1 = bY1; Y2 = bY2; } else { Y1 = bY2; Y2 = bY1; }
            Tag = null;
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="SButton"/> class.
        /// </summary>
        /// <param name="oKey">The key.</param>
        /// <param name="bX1">The upper left x coordinate.</param>
        /// <param name="bY1">The upper left y cordinate.</param>
        /// <param name="bX2">The lower right x cordinate.</param>
        /// <param name="bY2">The lower right y coordinate.</param>
        /// <param name="oTagObject">The tag object.</param>
        public SButton(EnKey oKey, byte bX1, byte bY1, byte bX2, byte bY2, Object oTagObject)
        {
            Key = oKey;
            if (bX1 <= bX2) { X1 = bX1; X2 = bX2; } else { X1 = bX2; X2 = bX1; }
            if (bY1 <= bY2) { Y1 = bY1; Y2 = bY2; } else { Y1 = bY2; Y2 = bY1; }
            Tag = oTagObject;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is empty.
        /// </summary>
        /// <value><c>true</c> if this instance is empty; otherwise, <c>false</c>.</value>
        public bool IsEmpty { get { return ((Key == EnKey.ARROW_UP) && (X1 == 0) && (Y1 == 0) && (X2 == 0) && (Y2 == 0)); } }

        /// <summary>
        /// Gets the width.
        /// </summary>
        /// <value>The width.</value>
        public byte Width { get { return (byte)Math.Abs(X2 - X1); } }
        /// <summary>
        /// Gets the heigth.
        /// </summary>
        /// <value>The heigth.</value>
        public byte Heigth { get { return (byte)Math.Abs(Y2 - Y1); } }

        /// <summary>
        /// Creates byte stream from this button.
        /// </summary>
        /// <param name="_deviceFamily">The device family.</param>
        /// <returns>Bytestream of the button</returns>
        virtual public byte[] GetByteStream(EnDeviceFamily _deviceFamily=EnDeviceFamily.TOUCH)
        {
            List<byte> lstByteStream = new List<byte>();
            // Only TOUCH_UI writes the key code per button; with the default TOUCH the image
            // writes the key once per group and each button takes 4 bytes.
            if (_deviceFamily == EnDeviceFamily.TOUCH_UI) { lstByteStream.Add((byte)Key); }
            // Sort the coordinates
            if (X2 < X1) { Swap(ref X1, ref X2); }
            // The public fields can be set out of order after construction, so the coordinates are
            // sorted here, changing the button itself.
            if (Y2 < Y1) { Swap(ref Y1, ref Y2); }

            lstByteStream.Add(X1);
            lstByteStream.Add(Y1);
            lstByteStream.Add(X2);
            lstByteStream.Add(Y2);
            return lstByteStream.ToArray();
        }
        /// <summary>
        /// Uses the XOR function to exchange the coordinates (Swaps the coordinates)
        /// </summary>
        /// <param name="a">first coordinate</param>
        /// <param name="b">second coordinate</param>
        protected void Swap(ref byte a, ref byte b)
        {
            // XOR swap, e.g. a=3, b=5: a becomes 6, b becomes 3, a becomes 5.
            a = (byte)(a ^ b);
            b = (byte)(b ^ a);
            a = (byte)(a ^ b);
        }
        /// <summary>
        /// compare this button with another button.
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns>true, if the buttons are the same</returns>
        public bool IsEqual(SButton obj)
        {
            // Compares key and coordinates only; Tag is ignored.
            return (CompareTo(obj) == 0);
        }
        /// <summary>
        /// compare this button with another button.
        /// </summary>
        /// <param name="obj">The object.</param>
        /// <returns>positive number, if the button is "bigger" otherwise negative number; Zero, if they are the same.</returns>
        public int CompareTo(SButton obj)
        {
            // Key discripanzy
            if ((byte)obj.Key > (byte)this.Key) { return 1; }
            // The sign is taken from obj: positive when obj has the higher key code, then the
            // higher upper-left corner, then the higher lower-right corner.
            if ((byte)obj.Key < (byte)this.Key) { return -1; }

            // X1 y1 euqal
            if ((obj.X1 > this.X1) || (obj.Y1 > this.Y1)) { return 1; }
            if ((obj.X1 < this.X1) || (obj.Y1 < this.Y1)) { return -1; }

            // X2 y2 equal
            if ((obj.X2 > this.X2) || (obj.Y2 > this.Y2)) { return 1; }
            if ((obj.X2 < this.X2) || (obj.Y2 < this.Y2)) { return -1; }

            return 0;
        }
        /// <summary>
        /// Returns a <see cref="System.String" /> that represents this instance.
        /// </summary>
        /// <returns>
        /// A <see cref="System.String" /> that represents this instance.
        /// </returns>
        public override string ToString()
        {
            // E.g. "ARROW_UP [1,2] .. [5,7]".
            return Key.ToString() + " [" + X1.ToString() + "," + Y1.ToString() + "] .. [" + X2.ToString() + "," + Y2.ToString() + "]";
        }
        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new object that is a copy of this instance.
        /// </returns>
        public object Clone() { return this.MemberwiseClone(); }
    }

    /// <summary>
    /// HSTouch button image class
    /// </summary>
    public class SButtonImage : SButtonImageAbstract
    {
        /// <summary>
        /// Length limit used by IsValid.
        /// </summary>
        public const int C_MAX_IMAGE_SIZE = 88;
        /// <summary>
        /// First byte of every image; SetFromByteStream rejects streams starting with anything
        /// else.
        /// </summary>
        public const byte C_MAGIC_NUMBER = 0xCA;

        /// <summary>
        /// Determines what device to connect
        /// </summary>
        public EnHSTouchType DeviceType;

        /// <summary>
        /// Specifies how to handle key locking
        /// </summary>
        public bool KeyLock;

        /// <summary>
        /// Specifies that transmission is aborted after 10 min of no touch
        /// </summary>
        public bool SleepAfter10Min;

        /// <summary>
        /// Specifies that the value of Key Code 001 is written into EEPROM
        /// </summary>
        public bool DecimalPointEEPROMWritingIndicator;

        /// <summary>
        /// Threshold for self-capacitance
        /// </summary>
        public byte SelfTouchThresh;

        /// <summary>
        /// Self-capacitance input period
        /// </summary>
        public byte SelfScanTime;

        /// <summary>
        /// Threshold for inter-electrode capacitance
        /// </summary>
        public byte MutTouchThresh;

        /// <summary>
        /// Mutual Capacitance Input Period
        /// </summary>
        public byte MutScanTime;

        /// <summary>
        /// Max. length the image can have in bytes
        /// </summary>
        protected override int MaxImageSize { get { return C_MAX_IMAGE_SIZE; } }

        /// <summary>
        /// Optional extended immunity parameters, null if not used
        /// </summary>
        public SImmunityParameter ImmunityParameter;

        /// <summary>
        /// True, if this instance has a immunity parameter
        /// </summary>
        public bool HasImmunityParameter { get { return ImmunityParameter != null; } }

        /// <summary>
        /// True, if the structure contains valid parameters
        /// </summary>
        public override bool IsValid
        {
            get
            {
                // Invalid when a key code 255 is present, when no key has buttons, or when the
                // serialized image, checksums and immunity block included, exceeds 88 bytes.
                bool bReturn = !ButtonDictionary.ContainsKey((EnKey)(Byte)255) & (ButtonDictionary.Count > 0);
                if (bReturn) { bReturn = (GetByteStream().Length <= MaxImageSize); }
                return bReturn;
            }
        }
        public override int Compare(object x, object y)
        {
            try
            {
                // Only exact SButtonImage instances compare; null or any other type, derived
                // classes included, gives -1. Equal byte streams give 0, otherwise 1, so this is
                // an equality test rather than an ordering.
                if ((x == null) || (x.GetType() != typeof(SButtonImage))
                    || (y == null) || (y.GetType() != typeof(SButtonImage))) { return -1; }
                // GetByteStream sorts the coordinates of each button, so this call can change the
                // buttons it compares.
                string sX = BytesToHexString(((SButtonImage)x).GetByteStream());
                string sY = BytesToHexString(((SButtonImage)y).GetByteStream());
                if (sX != sY) { return 1; }
                return 0;
            }
            catch (Exception)
            {
                return -1;
            }
        }

        /// <summary>
        /// Convert this structure in a byte stream
        /// </summary>
        /// <returns>Byte stream that represents this structure</returns>
        override public byte[] GetByteStream()
        {
            List<byte> lstByteStream = new List<byte>();
            // Layout: magic, key count, per key (key, button count, 4 bytes per button), status, 4
            // parameters, XOR checksum, then the optional immunity block. One key with one button
            // gives 2 + 2 + 4 + 5 + 1 = 14 bytes, 22 with the immunity block.
            lstByteStream.Add(C_MAGIC_NUMBER);
            // Counts and key codes are cast to one byte; values above 255 wrap.
            lstByteStream.Add((byte)ButtonDictionary.Count);
            foreach (KeyValuePair<EnKey, List<SButton>> oKeyValue in ButtonDictionary)
            {
                lstByteStream.Add((byte)oKeyValue.Key);
                lstByteStream.Add((byte)oKeyValue.Value.Count);
                foreach (SButton oButton in oKeyValue.Value) { lstByteStream.AddRange(oButton.GetByteStream()); }
            }
            // Status byte: bit 0 KeyLock, bits 1-2 DeviceType, bit 3 SleepAfter10Min, bit 4
            // DecimalPointEEPROMWritingIndicator. E.g. KeyLock, DeviceType 2 and SleepAfter10Min
            // give 0x01 | 0x04 | 0x08 = 0x0D.
            lstByteStream.Add((byte)((((Convert.ToByte(DecimalPointEEPROMWritingIndicator) & 0x01) << 4) 
                | ((Convert.ToByte(SleepAfter10Min) & 0x01) << 3)) 
                | (((byte)DeviceType & 0x03) << 1) | Convert.ToByte(KeyLock)));
            lstByteStream.Add(SelfTouchThresh);
            lstByteStream.Add(SelfScanTime);
            lstByteStream.Add(MutTouchThresh);
            lstByteStream.Add(MutScanTime);
            // XOR of all bytes so far; XOR over the whole main part including this checksum gives
            // 0.
            byte bChkSum = 0;
            foreach (byte bValue in lstByteStream) { bChkSum = (byte)(bChkSum ^ bValue); }
            lstByteStream.Add(bChkSum);
            // The immunity block follows the main checksum with its own XOR checksum: 7 values
            // plus 1 byte, 8 bytes in all.
            if (ImmunityParameter != null)
            {
                List<byte> lstImmunityParameter = new List<byte>();
                lstImmunityParameter.Add(ImmunityParameter.SendKeyDelay);
                lstImmunityParameter.Add(ImmunityParameter.SendKeyDelayHighNoise);
                lstImmunityParameter.Add(ImmunityParameter.KeyDetectionDelay);
                lstImmunityParameter.Add(ImmunityParameter.KeyHistory);
                lstImmunityParameter.Add(ImmunityParameter.SelfTouchNoiseThreshLow);
                lstImmunityParameter.Add(ImmunityParameter.SelfTouchNoiseThreshHigh);
                lstImmunityParameter.Add(ImmunityParameter.SelfTouchNoiseThreshBlock);
                byte bChkSumImmunityParameter = 0;
                foreach (byte bValue in lstImmunityParameter) { bChkSumImmunityParameter = (byte)(bChkSumImmunityParameter ^ bValue); }
                lstImmunityParameter.Add(bChkSumImmunityParameter);
                lstByteStream.AddRange(lstImmunityParameter);
            }
            return lstByteStream.ToArray();
        }

        /// <summary>
        /// Fill structure values from a byte array
        /// </summary>
        /// <param name="oByteStream">Bytes from which the structure values are to be transferred</param>
        /// <returns>True, if the transfer was successful, otherwise false</returns>
        override public bool SetFromByteStream(byte[] oByteStream)
        {
            bool bReturn = false;
            // Buttons are cleared before any check, so a rejected stream leaves the image without
            // buttons while the other fields keep their previous values.
            ClearButtons();
            try
            {
                if (oByteStream[0] == C_MAGIC_NUMBER)
                {
                    int iHasImmunityParameter = 0;
                    // The offsets below treat the returned value as the end of the used image and
                    // iHasImmunityParameter as the length of the immunity block, 0 when it is
                    // absent.
                    int iStatusByteOffset = HSTOUCH.GetParameterImageSizeUsed(oByteStream, ref iHasImmunityParameter);
                    // Offsets beyond 255 are rejected.
                    if (iStatusByteOffset > byte.MaxValue) { return false; }
                    byte bChkSum = 0;
                    // The main checksum covers every byte before it, including the magic number,
                    // matching GetByteStream.
                    for (int i = 0; i < iStatusByteOffset - iHasImmunityParameter - 1; i++) { bChkSum ^= oByteStream[i]; }
                    byte bChkSumImmunityParameter = 0;
                    // The immunity checksum covers only the 7 immunity values between the main
                    // checksum and itself.
                    for (int i = iStatusByteOffset - iHasImmunityParameter; i < iStatusByteOffset -1; i++) { bChkSumImmunityParameter ^= oByteStream[i]; }
                    if (oByteStream[iStatusByteOffset - iHasImmunityParameter - 1] == bChkSum)
                    {
                        if ((iHasImmunityParameter == 0) || ((iHasImmunityParameter > 0) && (oByteStream[iStatusByteOffset - 1] == bChkSumImmunityParameter)))
                        {
                            ClearButtons();
                            int iNumberKeys = oByteStream[1];
                            int iPos = 2;
                            // Key groups run up to the status byte, which sits 6 bytes before the
                            // main checksum end: status, 4 parameters, checksum. E.g. a 14-byte
                            // image without immunity block has its status at 8; the one group at 2
                            // holds one button at 4..7, then iPos reaches 8 and the loop stops.
                            while (iPos < iStatusByteOffset - iHasImmunityParameter - 6)
                            {
                                List<SButton> lstButtons = new List<SButton>();
                                EnKey oKey = (EnKey)oByteStream[iPos];
                                int iNumberCoordinates = oByteStream[iPos + 1];
                                // Calculate the next position
                                int iNextPos = 2 + (iNumberCoordinates * 4);
                                for (int iCordinates = 2; iCordinates < iNextPos; iCordinates += 4)
                                {
                                    // Calculate the position in array
                                    int iElement = iPos + iCordinates;
                                    // The constructor reorders the coordinates, so stored corners
                                    // may differ in order from the stream.
                                    SButton oButton = new SButton(oKey, oByteStream[iElement], oByteStream[iElement + 1], oByteStream[iElement + 2], oByteStream[iElement + 3]);
                                    lstButtons.Add(oButton);
                                }
                                Add(lstButtons);
                                // Calculate position for the next key
                                iPos += iNextPos;
                            }
                            // Bit positions mirror the status byte written by GetByteStream.
                            SleepAfter10Min = Convert.ToBoolean((oByteStream[iStatusByteOffset - iHasImmunityParameter - 6] & 0x08) >> 3);
                            DecimalPointEEPROMWritingIndicator = Convert.ToBoolean((oByteStream[iStatusByteOffset - iHasImmunityParameter - 6] & 0x10) >> 4);
                            DeviceType = (EnHSTouchType)((oByteStream[iStatusByteOffset - iHasImmunityParameter - 6] & 0x06) >> 1);
                            KeyLock = Convert.ToBoolean(oByteStream[iStatusByteOffset - iHasImmunityParameter - 6] & 0x01);
                            SelfTouchThresh = oByteStream[iStatusByteOffset - iHasImmunityParameter - 5];
                            SelfScanTime = oByteStream[iStatusByteOffset - iHasImmunityParameter - 4];
                            MutTouchThresh = oByteStream[iStatusByteOffset - iHasImmunityParameter - 3];
                            MutScanTime = oByteStream[iStatusByteOffset - iHasImmunityParameter - 2];
                            // Extended parameter available?
                            if (iHasImmunityParameter > 0)
                            {

                                ImmunityParameter = new SImmunityParameter();
                                // The 7 immunity values end one byte before the offset; that last
                                // byte is their checksum.
                                ImmunityParameter.SendKeyDelay = oByteStream[iStatusByteOffset - 8];
                                ImmunityParameter.SendKeyDelayHighNoise = oByteStream[iStatusByteOffset - 7];
                                ImmunityParameter.KeyDetectionDelay = oByteStream[iStatusByteOffset - 6];
                                ImmunityParameter.KeyHistory = oByteStream[iStatusByteOffset - 5];
                                ImmunityParameter.SelfTouchNoiseThreshLow = oByteStream[iStatusByteOffset - 4];
                                ImmunityParameter.SelfTouchNoiseThreshHigh = oByteStream[iStatusByteOffset - 3];
                                ImmunityParameter.SelfTouchNoiseThreshBlock = oByteStream[iStatusByteOffset - 2];
                            }
                            else { ImmunityParameter = null; }
                            bReturn = true;
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Index errors from a truncated or inconsistent stream end up here and yield
                // false.
                bReturn = false;
            }
            return bReturn;
        }
    }
}
