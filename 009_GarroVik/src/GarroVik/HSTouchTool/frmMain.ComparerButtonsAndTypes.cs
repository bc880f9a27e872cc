/*
 * Models the touch areas of a keypad device and turns them into a byte image and back. SButton
 * holds one rectangle for a key. SButtons groups rectangles by key and writes them, followed by a
 * config byte, four tuning bytes and an XOR checksum, into an image that SetFromByteStream parses
 * again and Export/Import carry as hex. ButtonComparer sorts list view items that hold an SButton
 * in their Tag. The enums and the struct declare keys, device types and connection state for the
 * form.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace Garrovik.HSTouchTool
{
  public partial class frmMain : Garrovik.UserControls.clsDPIAwarenessForm, Garrovik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea.IForm
  {
    /// <summary>
    /// Orders ListViewItems by the SButton in each Tag: key first, then X1, Y1, X2, Y2. Descending
    /// flips the sign, and SortOrder.None makes every pair equal.
    /// </summary>
    class ButtonComparer : System.Collections.IComparer
    {
      System.Windows.Forms.SortOrder oSortOrder;
      private int iComparisonResult;

      public ButtonComparer()
      {
        oSortOrder = SortOrder.None;
      }

      public ButtonComparer(SortOrder sortOrder)
      {
        oSortOrder = sortOrder;
      }

      /// <summary>
      /// For keys UP1 (0) and DOWN1 (2) this returns -1 ascending and 1 descending. Equal keys fall
      /// through to the coordinates.
      /// </summary>
      public int Compare(Object x, Object y)
      {
        if (((System.Windows.Forms.ListViewItem)x).Tag == null && ((System.Windows.Forms.ListViewItem)x).Tag == null) return 0;

        frmMain.SButton soa = (frmMain.SButton)((System.Windows.Forms.ListViewItem)x).Tag;
        frmMain.SButton sob = (frmMain.SButton)((System.Windows.Forms.ListViewItem)y).Tag;

        {
          if (soa.Key > sob.Key) iComparisonResult = 1;
          else if (soa.Key < sob.Key) iComparisonResult = -1;
          else if (soa.X1 != sob.X1) iComparisonResult = soa.X1.CompareTo(sob.X1);
          else if (soa.Y1 != sob.Y1) iComparisonResult = soa.Y1.CompareTo(sob.Y1);
          else if (soa.X2 != sob.X2) iComparisonResult = soa.X2.CompareTo(sob.X2);
          else if (soa.Y2 != sob.Y2) iComparisonResult = soa.Y2.CompareTo(sob.Y2);
          else iComparisonResult = 0;
        }
        switch (oSortOrder)
        {
          case SortOrder.Ascending:
            return (iComparisonResult);
          case SortOrder.Descending:
            return (-1 * iComparisonResult);
          default:
            return 0;
        } //switch
      }
    }
    #region "augmented class SButton"
    /// <summary>
    /// One rectangular touch area for a key in byte coordinates (0–255). Both constructors store
    /// the corners so that X1 &lt;= X2 and Y1 &lt;= Y2.
    /// </summary>
    public class SButton : IComparable<SButton>, System.ICloneable
    {
      public EnKey Key;
      public byte X1;
      public byte Y1;
      public byte X2;
      public byte Y2;
      public Object Tag;
      public SButton() { } // parameterless (for user application)
      public SButton(EnKey oKey, byte bX1, byte bY1, byte bX2, byte bY2)
      {
        Key = oKey;
        // Corners (10,40)-(5,20) are stored as X1=5, X2=10, Y1=20, Y2=40.
        if (bX1 <= bX2) { X1 = bX1; X2 = bX2; } else { X1 = bX2; X2 = bX1; }
        if (bY1 <= bY2) { Y1 = bY1; Y2 = bY2; } else { Y1 = bY2; Y2 = bY1; }       
        Tag = null;
      }
      public SButton(EnKey oKey, byte bX1, byte bY1, byte bX2, byte bY2, Object oTagObject)
      {
        Key = oKey;
        if (bX1 <= bX2) { X1 = bX1; X2 = bX2; } else { X1 = bX2; X2 = bX1; }
        if (bY1 <= bY2) { Y1 = bY1; Y2 = bY2; } else { Y1 = bY2; Y2 = bY1; }
        Tag = oTagObject;
      }

      /// <summary>
      /// The fields are public and can be set out of order, hence Math.Abs. The difference of two
      /// bytes is at most 255, so the cast cannot truncate.
      /// </summary>
      public byte Width { get { return (byte)Math.Abs(this.X2 - this.X1); } }
      public byte Heigth { get { return (byte)Math.Abs(this.Y2 - this.Y1); } }
      
      /// <summary>
      /// Writes X1, Y1, X2, Y2 after swapping fields that were set in the wrong order, so the call
      /// also reorders this object's own fields.
      /// </summary>
      public byte[] GetByteStream()
      {
        List<byte> lst = new List<byte>();
        if (this.X2 < this.X1) {  Swap(ref this.X1, ref this.X2);    }
        if (this.Y2 < this.Y1) { Swap(ref this.Y1, ref this.Y2); }
        lst.Add(this.X1);
        lst.Add(this.Y1);
        lst.Add(this.X2);
        lst.Add(this.Y2);
        return lst.ToArray();
      } //GetByteStream()      
      private void Swap(ref byte a, ref byte b) { a = (byte)(a ^ b); b = (byte)(b ^ a); a = (byte)(a ^ b); }

      public bool IsEqual(SButton obj) { return this.CompareTo(obj) == 0; }
      /// <summary>
      /// Returns 1 when the other button's key is larger, so sorting with it puts higher keys
      /// first. The result is 0 only when the key and all four coordinates match, and IsEqual
      /// relies on that.
      /// </summary>
      public int CompareTo(SButton obj)
      {
        if (obj.Key > this.Key) return 1;
        else if (obj.Key < this.Key) return -1;
        else if (obj.X1 > this.X1 || obj.Y1 > this.Y1) return 1;
        else if (obj.X1 < this.X1 || obj.Y1 < this.Y1) return -1;
        else if (obj.X2 > this.X2 || obj.Y2 > this.Y2) return 1;
        else if (obj.X2 < this.X2 || obj.Y2 < this.Y2) return -1;
        else return 0;
      } //CompareTo
      public override string ToString()
      { return this.Key.ToString() + " [" + this.X1.ToString() + "," + this.Y1.ToString() + "] .. [" + this.X2.ToString() + "," + this.Y2.ToString() + "]";}
      public object Clone() { return this.MemberwiseClone(); }

    } //class SButton
    #endregion

  
    #region "augmented class SButtons"
    /// <summary>
    /// Holds all rectangles of a configuration grouped by key, plus the device settings written
    /// after them in the image.
    /// </summary>
    public class SButtons
    {
      Dictionary<EnKey, List<SButton>> oButtonDictionary;
      /// <summary>
      /// Created lazily and replaced by Clear, so callers never get null.
      /// </summary>
      public Dictionary<EnKey, List<SButton>> ButtonDictionary
      {
        get
        {
          if (this.oButtonDictionary == null) this.oButtonDictionary = new Dictionary<EnKey, List<SButton>>();
          return this.oButtonDictionary;
        }
      } //ButtonDictionary
      /// <summary>
      /// Flattens the groups in dictionary enumeration order. HasElements and GetElementsCount
      /// rebuild this list on every call.
      /// </summary>
      public List<SButton> GetAsList()
      {
        List<SButton> lst = new List<SButton>();
        if (ButtonDictionary != null)
          foreach (KeyValuePair<EnKey, List<SButton>> oPair in ButtonDictionary)
          {            
            foreach (SButton oSButton in oPair.Value)
            { lst.Add(oSButton); }
          }
        return lst;
      } //GetAsList()
      public bool HasElements
      { get { return (GetAsList().Count > 0); } }
      public int GetElementsCount()
      { return GetAsList().Count; }
      public void Modify(SButton oOldButton, SButton oNewButton)
      {
        this.Remove(oOldButton);
        this.Add(oNewButton);
      } //Modify
      /// <summary>
      /// False if any button uses EnKey.UNKNOWN, or if the whole serialized image, checksum
      /// included, is longer than C_MAX_IMAGE_SIZE.
      /// </summary>
      public bool IsValid
      {
        get
        {
          bool bRetVal = ButtonDictionary.ContainsKey(EnKey.UNKNOWN) == false;
          if (!bRetVal) return bRetVal;
          bRetVal = new List<byte>(this.GetByteStream()).Count <= frmMain.C_MAX_IMAGE_SIZE;
          return bRetVal;
        } //get
      } //IsValid
      
      /// <summary>
      /// SButton does not override Equals, so List.Contains compares references. A clone with the
      /// same values becomes a separate entry, while adding the same instance twice does nothing.
      /// </summary>
      public void Add(SButton oButton)
      {
        if (!ButtonDictionary.ContainsKey(oButton.Key)) ButtonDictionary.Add(oButton.Key, new List<SButton>());
        if (!ButtonDictionary[oButton.Key].Contains(oButton)) ButtonDictionary[oButton.Key].Add(oButton);
      }
      public void Remove(SButton oButton)
      {
        if (ButtonDictionary.ContainsKey(oButton.Key) && ButtonDictionary[oButton.Key].Contains(oButton)) ButtonDictionary[oButton.Key].Remove(oButton);        
        // Drops the key once its last button is removed, so no group with zero shapes is written.
        if (ButtonDictionary.ContainsKey(oButton.Key) && ButtonDictionary[oButton.Key].Count == 0) ButtonDictionary.Remove(oButton.Key);

      }
      public bool Contains(SButton oButton)
      {
        return (ButtonDictionary.ContainsKey(oButton.Key) && ButtonDictionary[oButton.Key].Contains(oButton));
      }
      public void Add(List<SButton> lstButtons) { foreach (SButton oButton in lstButtons) { Add(oButton); } }
      public void Clear() { this.oButtonDictionary = new Dictionary<EnKey, List<SButton>>(); }
      public const byte C_MAGIC_NUMBER = 202;
      /// <summary>
      /// The layout is magic 202, the key count, then per key its key byte, shape count n and 4n
      /// coordinate bytes. After that come the config byte, SelfTouchThresh, SelfScanTime,
      /// MutThresh, MutScanTime and the XOR of all earlier bytes. One key with one shape gives 2 +
      /// 2 + 4 + 6 = 14 bytes.
      /// </summary>
      public byte[] GetByteStream()
      {
        List<byte> lst = new List<byte>();
        lst.Add(C_MAGIC_NUMBER); //MagicNumber        
        lst.Add((byte)ButtonDictionary.Count); //number of elements
        foreach (KeyValuePair<EnKey, List<SButton>> oPair in ButtonDictionary)
        {
          lst.Add((byte)oPair.Key); //element key
          lst.Add((byte)(oPair.Value.Count)); // number of (=n) shapes
          foreach (SButton oButton in oPair.Value) { lst.AddRange(oButton.GetByteStream()); } //write n union bytes        
        }
        // In the config byte, bit 4 is DecimalPointEEPROMWritingIndicator, bit 3 is
        // SleepAfter10Min, bits 1–2 are DeviceType and bit 0 is KeyLock. HSTOUCH_IL with sleep and
        // key lock set gives 0x08 | 0x02 | 0x01 = 0x0B.
        lst.Add( (byte)((Convert.ToByte(DecimalPointEEPROMWritingIndicator) & 0x1) << 4 | (Convert.ToByte(SleepAfter10Min) & 0x1) << 3 |((byte)(DeviceType) & 0x3) << 1 | Convert.ToByte(KeyLock) ) );        
        lst.Add( SelfTouchThresh );
        lst.Add( SelfScanTime);
        lst.Add(MutThresh);
        lst.Add(MutScanTime);
        byte bCRC = 0;
        foreach (byte b in lst) { bCRC = (byte)(bCRC ^ b); }
        lst.Add(bCRC);
        return lst.ToArray();
      } //GetByteStream()
      /// <summary>
      /// Clears the set first, so after a failure it is empty or holds the groups parsed so far.
      /// Returns true only if the magic number, size limit and checksum pass and the config byte is
      /// at most 0x1F. Any exception, such as a read past the array, gives false.
      /// </summary>
      public bool SetFromByteStream(byte[] oByteStream)
      {
      bool bRetVal = false;
        this.Clear();
        try
        {
          if (oByteStream[0] == C_MAGIC_NUMBER)
          {
            // This length locates the trailer: its last 6 bytes are the config byte, the four
            // tuning bytes and the checksum.
            int parameterImageSizeUsed = Garrovik.Communication.HSTOUCH.GetParameterImageSizeUsed(oByteStream);
            if (parameterImageSizeUsed <= frmMain.iMaxDisplayPixel) {
                byte bCRC = 0;
                // Mirrors GetByteStream: the XOR of bytes 0 .. size-2 must equal byte size-1.
                for (int i = 0; i < parameterImageSizeUsed - 1; i++) { bCRC = (byte)(bCRC ^ oByteStream[i]); }
                if (oByteStream[parameterImageSizeUsed - 1] == bCRC)
                {
                    byte bCount = oByteStream[1];
                    int iIndex = 2;
                    while (iIndex < parameterImageSizeUsed - 6)
                    {
                        List<SButton> lstOneTypeButtons = new List<SButton>();
                        EnKey oEnKey = (EnKey)oByteStream[iIndex];
                        int bCountSquares = oByteStream[iIndex + 1];
                        // Each group takes 2 header bytes plus 4 per shape. With n=2, boffSet is
                        // 10, k takes 2 and 6, and iIndex moves 10 bytes on to the next key byte.
                        int boffSet = 2 + bCountSquares * 4;
                        for (int k = 2; k < boffSet; k += 4)
                        {
                            int iCurrIndex = iIndex + k;
                            SButton oCurrSButton = new SButton(
                                oEnKey,
                                oByteStream[iCurrIndex + 0],
                                oByteStream[iCurrIndex + 1],
                                oByteStream[iCurrIndex + 2],
                                oByteStream[iCurrIndex + 3]);
                            lstOneTypeButtons.Add(oCurrSButton);
                        }
                        this.Add(lstOneTypeButtons);
                        iIndex += boffSet;
                    }
                    byte first_byte = oByteStream[parameterImageSizeUsed - 6];
                    // Above 0x1F, bits outside the five used ones are set. The flags are then left
                    // unchanged and the method returns false, though the tuning bytes below are
                    // still read.
                    if (first_byte <= 0x1F)
                    {
                        this.SleepAfter10Min = Convert.ToBoolean((first_byte >> 3) & 1);
                        this.DecimalPointEEPROMWritingIndicator = Convert.ToBoolean((first_byte >> 4) & 1);
                        this.DeviceType = (EnHSTouchType)((first_byte >> 1) & 3);
                        this.KeyLock = Convert.ToBoolean(first_byte & 1);
                        bRetVal = true;
                    } //touchconfig                    
                    this.SelfTouchThresh = oByteStream[parameterImageSizeUsed - 5];
                    this.SelfScanTime = oByteStream[parameterImageSizeUsed - 4];
                    this.MutThresh = oByteStream[parameterImageSizeUsed - 3];
                    this.MutScanTime = oByteStream[parameterImageSizeUsed - 2];
                }
            }
          }
          
        }
        catch (Exception)
        {   bRetVal = false;        }
        return bRetVal;
      } //SetFromByteStream(...)

      public String Export()
      {        
        return  Garrovik.Tools.Utilities.clsConvert.convertBytesToHexString(this.GetByteStream());
      } //Export()
      public Boolean Import(String sHexString)
      {
        bool bRetVal = false;
        try
        {
          // Exceptions from the hex conversion are caught here as well and reported as false.
          bRetVal = this.SetFromByteStream( Garrovik.Tools.Utilities.clsConvert.convertHexStringToBytes(sHexString) );
        }
        catch (Exception)
        {   bRetVal = false;     }
        return bRetVal;
      } //Import(..)
      /// <summary>
      /// Settings packed into the image trailer at the positions shown in GetByteStream.
      /// </summary>
      public HSTouchTool.frmMain.EnHSTouchType DeviceType;
      public bool KeyLock;
      public bool SleepAfter10Min;
      public bool DecimalPointEEPROMWritingIndicator;
      public byte SelfTouchThresh;
      public byte SelfScanTime;
      public byte MutThresh;
      public byte MutScanTime;
    } //end of subclass SButtons
    #endregion
    #region "delegates"
    private delegate void CallDelegate();
    private delegate void CallDelegateString(string s);
    private delegate void CallDelegateShowError(string sMessage, bool bError);
    #endregion
  
  

    #region "enumerations"
    private enum EnThreadState
    {
      SLEEP = 0,
      DISCONNECTED = 1,
      CONNECTED_ISALIVE = 2,
      CONNECTED_BOOTLOADER = 3,
      DOWNLOADING_TASK = 4,
      UPLOADING_TASK = 5,
      VERIFYING_TASK = 6,
      FLASHING_TASK = 7,
      PERFORMING_TASK = 8,
      PERFORMING_TASK_FINISHED = 9,
      FINISHED_TASK = 10,
    }
    /// <summary>
    /// Stored in two bits of the config byte, so only values 0–3 fit, and 2 has no named member.
    /// </summary>
    public enum EnHSTouchType
    {
      HSTOUCH_UD = 0,
      HSTOUCH_IL = 1,
      HSCTOUCH_UD_WRK = 3,     
    } 
    /// <summary>
    /// The numeric values are the key bytes written to the image. UNKNOWN (255) marks a button that
    /// makes IsValid false.
    /// </summary>
    public enum EnKey//enumeration key names -> order key buttons
    {
      UNKNOWN = 255,
      UP1 = 0,
      UP2 = 1,
      DOWN1 = 2,
      DOWN2 = 3,
      MEMO1 = 4,
      MEMO2 = 5,
      MEMO3 = 6,
      MEMO4 = 7,
      MEMO5 = 8,
      MEMO6 = 9,
      SKEY = 10,
      USER = 11
    } //end of enum EnKey
    public enum EnConnState
    {
      Disconnected = 0,
      Connected = 1,
      BootloaderConnected = 2
    }
    #endregion
    #region "struct"
    #region "struct SCBConnectionState"
    /// <summary>
    /// Groups the connection state with the device or bootloader identity, its interface object and
    /// its version numbers.
    /// </summary>
    public struct SCBConnectionState
    {
      public EnConnState State;
      public Garrovik.Communication.Communication.EnumDevice ConnectedDevice;
      public Garrovik.Communication.IControlBox Controlbox;
      public Garrovik.Communication.Communication.EnumBootloaderClass ConnectedBootloader;
      public Garrovik.Communication.IBootloader Bootloader;
      public System.Version Version;
      public System.Version ConfigRevision;
    } //end of struct SCBConnectionState
    #endregion
    #endregion
    private delegate void dDragNDrop(string sDragDrop);
  } //end of class frmMain
}
