/*
 * Drives an XCP control box over a serial port wrapper. It frames, sends and checks packets,
 * probes whether a device answers, and publishes static tables of the device types, names and
 * variants it accepts. Construction stores the port wrapper, sets timeouts and default transfer
 * sizes, then builds the product tables through GetSupportedProducts. Connection checks go through
 * the private IsAlive, which resets the port in InitSerialInterface, swaps in short timeouts and
 * retry counts, can raise DTR and repeat the connect command as a burst, and then restores the
 * saved settings. TransferData wraps payloads as length byte, data and checksum, and
 * ReadRawXCPPacket reads replies of that same shape.
 */
#region "Imports"

using System;

using System.Collections.Generic;
using System.IO.Ports;

using System.ComponentModel;

using System.Security;
using System.Threading;

using System.Runtime.CompilerServices;

using GarroVik.Communication.Base.CB;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;

using GarroVik.Communication.Base.CB.DataTypes;



using GarroVik.Communication.Wrapper.Interfaces;



using GarroVik.FlashTool.DataTypes;

#endregion // Imports

namespace GarroVik.Communication.UART.Base
{
   /// <summary>
   /// Binds the XCP command layer inherited from ControlBoxXCP to one port wrapper held in Serial.
   /// The debug helpers and the port setup in this class all use that wrapper, so it must be set
   /// before any of them run, and both constructors set it first.
   /// </summary>
   [EditorBrowsable(EditorBrowsableState.Always)]
   public class UnknownXCPOnUARTControlbox : ControlBoxXCP
   {
      #region "VARIABLES"

      /// <summary>
      /// Tag put in front of each log line written through the helpers below. It is read lazily, so
      /// the value it holds at log time is the one used.
      /// </summary>
      private static string C_DEBUG_NAME = "UNKN_XCP_UART";

      /// <summary>
      /// Device enum and device class this type stands for. The class value matches the one the
      /// constructor passes to the base class.
      /// </summary>
      internal const EDevice C_CONTROLBOX_ENUM = EDevice.UnknownXCP;
      internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.XCPDevices;

      #endregion // VARIABLES

      #region "Single line logging"

      #region "DEBUG"

      /// <summary>
      /// Instance entry point for plain text messages. It forwards to the static overload with this
      /// instance's Serial as the port, and passes the caller attributes on explicitly, so the
      /// logged file, member and line belong to the original caller and not to this wrapper.
      /// </summary>
      private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
      {
         ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
      }

      /// <summary>
      /// Wraps the finished string in a Lazy so that every overload ends in the single Lazy-based
      /// overload below; the caller attributes pass through unchanged.
      /// </summary>
      private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1) // https://msdn.microsoft.com/en-us/library/system.runtime.compilerservices.callermembernameattribute(v=vs.110).aspx
      {
         ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath, memberName, callingLineNum);
      }

      /// <summary>
      /// Last step before Communication.ShowAndLogDebugMessage. The debug tag, the thread id and
      /// the message are each handed over as Lazy values, so none of them is computed here; they
      /// run only when the shared logger reads their Value.
      /// </summary>
      private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
      {
         Communication.ShowAndLogDebugMessage(new Lazy<string>(() => { return C_DEBUG_NAME; }), new Lazy<string>(() => { return Communication.GetThreadID(); }), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
      }

      /// <summary>
      /// Overload for byte dumps. The message and the hex text are built together inside the Lazy,
      /// so the array is formatted only when the value is read. BitConverter.ToString gives
      /// dash-separated pairs, so {0x02, 0xFF, 0x00} becomes "02-FF-00", and a null or zero-length
      /// array is logged as "null|empty". No exception is attached to these messages.
      /// </summary>
      private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
      {
         ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s + " : " + ((data != null) && (data.Length > 0) ? BitConverter.ToString(data) : "null|empty"); }), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
      }

      #endregion "DEBUG"

      #endregion "Single line logging"

      #region "CONTROLBOX"

      #region "GENERELL"

      /// <summary>
      /// Default limits used until a connect reply fills SConnectInfo: 18 bytes for command objects
      /// and 18 for data transfer objects. IsAlive passes this.SConnectInfo as an out argument to
      /// XCPConnect, so the language forces that call to overwrite it on every connection check,
      /// whether the check succeeds or not.
      /// </summary>
      private void InitSConnectInfoDefault()
      {
         StructConnectInfo SConnectInfoDefault = new StructConnectInfo
         {
            MaxCommandTransferObjectSize = 18,
            MaxDataTransferObjectSize = 18,
         };
         this.SConnectInfo = SConnectInfoDefault;
      }

      /// <summary>
      /// Public entry point for the generic device. It chains to the protected constructor with
      /// EDevice.UnknownXCP and the display name "Unknown".
      /// </summary>
      public UnknownXCPOnUARTControlbox(IPortWrapper oSerialInterfaceInstance)
        : this(oSerialInterfaceInstance, EDevice.UnknownXCP, "Unknown") { }

      /// <summary>
      /// Shared constructor for this class and for derived classes. The device class passed to the
      /// base is fixed at XCPDevices, while the device enum and the name come from the caller. The
      /// port wrapper is stored before anything else, the timeout properties take the private
      /// constants below, and InitSupportedProducts runs last, building all three product tables
      /// from scratch for each instance.
      /// </summary>
      protected UnknownXCPOnUARTControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName)
         : base(EDeviceClasses.XCPDevices, oCBType, sCBName)
      {
         this.Serial = oSerialInterfaceInstance;

         // ReadTimeout is the value the private IsAlive saves, overrides and restores around each
         // connection check; here it starts at 100.
         this.ReadTimeout = TIMEOUT_READ;
         this.WriteTimeout = TIMEOUT_WRITE;
         this.ParameterCommitTimeout = TIMEOUT_PARAMETER_COMMIT;
         this.BeginParameterDownloadTimeout = TIMEOUT_BEGIN_PARAMETER_DOWNLOAD;
         this.EnterBootloaderTimeout = TIMEOUT_ENTER_BOOTLOADER;

         // ConnectionCheckTimeout is the read timeout the private IsAlive falls back on when it
         // gets a negative timeout, as it does from SendBurst and IsOnline.
         this.ConnectionCheckTimeout = TIMEOUT_CONNECTION_CHECK;
         this.InitSConnectInfoDefault();
         this.InitSupportedProducts();
      }

      /// <summary>
      /// Copies the three tables from GetSupportedProducts into the instance: the per-device
      /// product info comes back as the return value, and the name-to-device map and the product
      /// type/variant/display table come back through the out parameters.
      /// </summary>
      private void InitSupportedProducts()
      {
         Dictionary<string, EDevice> dicSupportedCBNameEnum;
         Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName;

         this.SupportedCBType2ProdInfo = GetSupportedProducts(out dicSupportedCBNameEnum, out dicSupportedCBVariantName);
         this.SupportedDeviceNameEnums = dicSupportedCBNameEnum;
         this.SupportedDeviceTypeDeviceVariantDisplayNames = dicSupportedCBVariantName;
      }

      /// <summary>
      /// Builds the product catalog in three steps. First comes a hand-written table from product
      /// type to variant to display entries. Then a per-device summary is derived from that table.
      /// Last comes a separate hand-written map from display names to device enums. The method is
      /// static and takes no inputs, so every call returns new dictionaries with the same content.
      /// </summary>
      public static Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
      {
         Dictionary<EDevice, SProduct> dicSupportedCBTypeProdInfo = new Dictionary<EDevice, SProduct>();
         Dictionary<EInternalProductVariant, List<SDeviceDisplay>> dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>>();

         // The outer key is the product type and the inner key is the variant. Each variant holds
         // one or more display entries, each naming a device enum, in the SMARTneo families a
         // number 1 or 2, and two strings. Dictionary.Add throws on a repeated key, so each
         // product type may appear only once in this table.
         dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
         // BasicS
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.BasicS, "BasicS", "BasicS") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.BasicS, dicSupportedCBDisplayName);
         // CBC-RENLATIX
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.CBCRenlatix, "CBC-RENLATIX", "CBC-RENLATIX") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.CBCSUSPA, dicSupportedCBDisplayName);
         // Flex-C
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.FLEXComfort, "FlexC", "FlexC") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.FLEXComfort, "FlexC", "FlexC") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.FLEXComfort, "FlexC", "FlexC") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.Flex_C, dicSupportedCBDisplayName);
         // Flex-LAZ
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.CBCLAZBOY, "Flex-LAZ", "Flex-LAZ") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.Flex_LAZ, dicSupportedCBDisplayName);
         // Flex-B
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.FLEXBasic, "FlexB", "FlexB") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.Flex_B, dicSupportedCBDisplayName);
         // COMPACT-3
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_3, "COMPACT-3", "COMPACT-3") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_3, "COMPACT-e-3", "COMPACT-3") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_3, "COMPACT-e+-3", "COMPACT-3") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_3, "COMPACT-3", "COMPACT-3") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.COMPACT_3, dicSupportedCBDisplayName);
         // COMPACT-2
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_2, "COMPACT-2", "COMPACT-2") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_2, "COMPACT-e-2", "COMPACT-2") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_2, "COMPACT-e+-2", "COMPACT-2") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACT_2, "COMPACT-2", "COMPACT-2") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.COMPACT_2, dicSupportedCBDisplayName);
         // CBC-KB
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.CBCKB, "CBC-KB", "CBC-KB") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.CBCKB, "CBC-KB-e", "CBC-KB") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.CBCKB, "CBC-KB-e+", "CBC-KB") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.CBCKB, dicSupportedCBDisplayName);
         // SMART-2
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMART_2, "SMART-e-2", "SMART-2") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMART_2, "SMART-e+-2", "SMART-2") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMART_2_KB, "SMART-e-2-KB", "SMART-2-KB") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMART_2_KB, "SMART-e+-2-KB", "SMART-2-KB") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SMART_2, dicSupportedCBDisplayName);
         // LIBERTY
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.LIBERTY, "LIBERTY", "LIBERTY") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.LIBERTY, dicSupportedCBDisplayName);
         // SIMPLICITYframe
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SIMPLICITYframe, "FRAMEcontrol-SFS", "FRAMEcontrol-SFS") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SIMPLICITYframe, dicSupportedCBDisplayName);
         // VICI-ABF
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.VICI_ABF, "VICI-ABF", "VICI-ABF") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.VICI_ABF, dicSupportedCBDisplayName);
         // SMART-NEO
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneo, 1, "SMARTneo-1", "SMARTneo"), new SDeviceDisplay(EDevice.SMARTneo, 2, "SMARTneo-2", "SMARTneo") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneo, 1, "CBC-OV-1", "SMARTneo"), new SDeviceDisplay(EDevice.SMARTneo, 2, "CBC-OV-2", "SMARTneo") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoKB, 1, "SMARTneo-KB-1", "SMARTneo-KB"), new SDeviceDisplay(EDevice.SMARTneoKB, 2, "SMARTneo-KB-2", "SMARTneo-KB") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoSga, 1, "SMARTneo-sga-1", "SMARTneo-sga"), new SDeviceDisplay(EDevice.SMARTneoSga, 2, "SMARTneo-sga-2", "SMARTneo-sga") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SMART_NEO, dicSupportedCBDisplayName);
         // SMART-NEO PRO
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoPro, 1, "SMARTneo-pro-1", "SMARTneo-pro"), new SDeviceDisplay(EDevice.SMARTneoPro, 2, "SMARTneo-pro-2", "SMARTneo-pro") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoPro, 1, "CBC-pro-OV-1", "SMARTneo-pro"), new SDeviceDisplay(EDevice.SMARTneoPro, 2, "CBC-pro-OV-2", "SMARTneo-pro") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoKBPro, 1, "SMARTneo-pro-KB-1", "SMARTneo-pro-KB"), new SDeviceDisplay(EDevice.SMARTneoKBPro, 2, "SMARTneo-pro-KB-2", "SMARTneo-pro-KB") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoPro, 1, "SMARTneo-pro-sga-1", "SMARTneo-pro"), new SDeviceDisplay(EDevice.SMARTneoPro, 2, "SMARTneo-pro-sga-2", "SMARTneo-pro") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SMART_NEO_PRO, dicSupportedCBDisplayName);
         // SMART-NEO 2G
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoV2, 1, "SMARTneo2G-1", "SMARTneo2G"), new SDeviceDisplay(EDevice.SMARTneoV2, 2, "SMARTneo2G-2", "SMARTneo2G") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoV2, 1, "CBC-OV-1", "SMARTneo2G"), new SDeviceDisplay(EDevice.SMARTneoV2, 2, "CBC-OV-2", "SMARTneo2G") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoKBV2, 1, "SMARTneo2G-KB-1", "SMARTneo2G-KB"), new SDeviceDisplay(EDevice.SMARTneoKBV2, 2, "SMARTneo2G-KB-2", "SMARTneo2G-KB") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoSgaV2, 1, "SMARTneo2G-sga-1", "SMARTneo2G"), new SDeviceDisplay(EDevice.SMARTneoSgaV2, 2, "SMARTneo2G-sga-2", "SMARTneo2G") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SMART_NEO_2G, dicSupportedCBDisplayName);
         // SMART-NEO PRO 2G
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoProV2, 1, "SMARTneo2G-pro-1", "SMARTneo2G-pro"), new SDeviceDisplay(EDevice.SMARTneoProV2, 2, "SMARTneo2G-pro-2", "SMARTneo2G-pro") } }, { EInternalProductVariant.COMPACT_ECO, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoProV2, 1, "CBC-pro-OV-1", "SMARTneo2G-pro"), new SDeviceDisplay(EDevice.SMARTneoProV2, 2, "CBC-pro-OV-2", "SMARTneo2G-pro") } }, { EInternalProductVariant.COMPACT_ECO_PLUS, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoKBProV2, 1, "SMARTneo2G-KB-pro-1", "SMARTneo2G-KB-pro"), new SDeviceDisplay(EDevice.SMARTneoKBProV2, 2, "SMARTneo2G-KB-pro-2", "SMARTneo2G-KB-pro") } }, { EInternalProductVariant.COMPACT_SINGLE_HALL, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneoProV2, 1, "SMARTneo2G-pro-sga-1", "SMARTneo2G-pro"), new SDeviceDisplay(EDevice.SMARTneoProV2, 2, "SMARTneo2G-pro-sga-2", "SMARTneo2G-pro") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SMART_NEO_PRO_2G, dicSupportedCBDisplayName);
         // SMART-NEO 3G
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.SMARTneo3G, "SMARTneo3G", "SMARTneo3G") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.SMART_NEO_3G, dicSupportedCBDisplayName);
         // COMPACT-NEO
         dicSupportedCBDisplayName = new Dictionary<EInternalProductVariant, List<SDeviceDisplay>> { { EInternalProductVariant.STANDARD, new List<SDeviceDisplay> { new SDeviceDisplay(EDevice.COMPACTneo, "COMPACTneo", "COMPACTneo") } } };
         dicSupportedCBVariantName.Add(EInternalProductType.COMPACT_NEO, dicSupportedCBDisplayName);

         // Second step: derive one SProduct per device enum from the table above.
         SProduct cCodriverProduct;
         dicSupportedCBTypeProdInfo = new Dictionary<EDevice, SProduct>();
         // Each device enum appears under exactly one product type in the table, so the product
         // type stored for a device does not depend on the order in which the dictionaries are
         // walked.
         foreach (KeyValuePair<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> cCodriverVariant in dicSupportedCBVariantName)
         {
            foreach (KeyValuePair<EInternalProductVariant, List<SDeviceDisplay>> cCoDeviceVariantDisplayName in cCodriverVariant.Value)
            {
               foreach (SDeviceDisplay cSDeviceDisplay in cCoDeviceVariantDisplayName.Value)
               {
                  // Only the first sighting of a device creates its entry. The entry starts with
                  // an empty variant list, and the switch picks its platform and product line.
                  if (!dicSupportedCBTypeProdInfo.ContainsKey(cSDeviceDisplay.DeviceType))
                  {
                     EFWPlatformType cEFWProtocol = EFWPlatformType.UNKNOWN;
                     EProductLine cEProductLine = EProductLine.UNKNOWN;
                     // Devices not named in this switch, such as CBCRenlatix, keep the UNKNOWN
                     // platform and product line.
                     switch (cSDeviceDisplay.DeviceType)
                     {
                        case EDevice.BasicS:
                        case EDevice.COMPACT_2:
                        case EDevice.COMPACT_3:
                        case EDevice.CBCKB:
                        case EDevice.SMART_2:
                        case EDevice.SMART_2_KB:
                        case EDevice.SMARTneo:
                        case EDevice.SMARTneoPro:
                        case EDevice.SMARTneoKB:
                        case EDevice.SMARTneoKBPro:
                        case EDevice.SMARTneoV2:
                        case EDevice.SMARTneoProV2:
                        case EDevice.SMARTneoKBV2:
                        case EDevice.SMARTneoKBProV2:
                        case EDevice.SMARTneoSga:
                        case EDevice.SMARTneoSgaV2:
                        case EDevice.SMARTneo3G:
                        case EDevice.COMPACTneo:
                           cEFWProtocol = EFWPlatformType.OFFICE_PLATFORM;
                           cEProductLine = EProductLine.OFFICE;
                           break;
                        case EDevice.CBCLAZBOY:
                        case EDevice.FLEXBasic:
                        case EDevice.FLEXComfort:
                        case EDevice.LIBERTY:
                        case EDevice.VICI_ABF:
                           cEFWProtocol = EFWPlatformType.HOME_CARE_PLATFORM;
                           cEProductLine = EProductLine.HOME_CARE;
                           break;
                        case EDevice.SIMPLICITYframe:
                           cEFWProtocol = EFWPlatformType.HOME_MODULEKIT;
                           cEProductLine = EProductLine.HOME_CARE;
                           break;

                     }
                     dicSupportedCBTypeProdInfo.Add(cSDeviceDisplay.DeviceType, new SProduct(cCodriverVariant.Key, new List<EInternalProductVariant>(), cEFWProtocol, cEProductLine));
                  }
                  if (dicSupportedCBTypeProdInfo.ContainsKey(cSDeviceDisplay.DeviceType))
                  {
                     // This runs for every display entry, not once per variant, so a variant with
                     // two displays for one device is added twice. For example, SMARTneoKB gets
                     // COMPACT_ECO_PLUS twice from its two numbered entries.
                     dicSupportedCBTypeProdInfo[cSDeviceDisplay.DeviceType].ProductVariants.Add(cCoDeviceVariantDisplayName.Key);
                  }
               }
            }
         }

         // Third step. The name-to-device map is written by hand and not derived from the display
         // table, so it also holds aliases that the table lacks, such as "FLEX Comfort" and
         // "CBC-ELRERIX". Each add is guarded by ContainsKey, so when a name is listed twice the
         // first mapping stays and the later one is skipped without an error.
         dicSupportedCBNameEnum = new Dictionary<string, EDevice>();
         if (!dicSupportedCBNameEnum.ContainsKey("BasicS"))
         {
            dicSupportedCBNameEnum.Add("BasicS", EDevice.BasicS);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-RENLATIX"))
         {
            dicSupportedCBNameEnum.Add("CBC-RENLATIX", EDevice.CBCRenlatix);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("FlexC"))
         {
            dicSupportedCBNameEnum.Add("FlexC", EDevice.FLEXComfort);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("FLEX Comfort"))
         {
            dicSupportedCBNameEnum.Add("FLEX Comfort", EDevice.FLEXComfort);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("FlexC"))
         {
            dicSupportedCBNameEnum.Add("FlexC", EDevice.FLEXComfort);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("FlexC"))
         {
            dicSupportedCBNameEnum.Add("FlexC", EDevice.FLEXComfort);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("Flex-LAZ"))
         {
            dicSupportedCBNameEnum.Add("Flex-LAZ", EDevice.CBCLAZBOY);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-ELRERIX"))
         {
            dicSupportedCBNameEnum.Add("CBC-ELRERIX", EDevice.CBCLAZBOY);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("FlexB"))
         {
            dicSupportedCBNameEnum.Add("FlexB", EDevice.FLEXBasic);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACT-3"))
         {
            dicSupportedCBNameEnum.Add("COMPACT-3", EDevice.COMPACT_3);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACT-e-3"))
         {
            dicSupportedCBNameEnum.Add("COMPACT-e-3", EDevice.COMPACT_3);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACT-e+-3"))
         {
            dicSupportedCBNameEnum.Add("COMPACT-e+-3", EDevice.COMPACT_3);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACT-2"))
         {
            dicSupportedCBNameEnum.Add("COMPACT-2", EDevice.COMPACT_2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACT-e-2"))
         {
            dicSupportedCBNameEnum.Add("COMPACT-e-2", EDevice.COMPACT_2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACT-e+-2"))
         {
            dicSupportedCBNameEnum.Add("COMPACT-e+-2", EDevice.COMPACT_2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-KB"))
         {
            dicSupportedCBNameEnum.Add("CBC-KB", EDevice.CBCKB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-KB-e"))
         {
            dicSupportedCBNameEnum.Add("CBC-KB-e", EDevice.CBCKB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-KB-e+"))
         {
            dicSupportedCBNameEnum.Add("CBC-KB-e+", EDevice.CBCKB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMART-2"))
         {
            dicSupportedCBNameEnum.Add("SMART-2", EDevice.SMART_2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMART-e+-2"))
         {
            dicSupportedCBNameEnum.Add("SMART-e+-2", EDevice.SMART_2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMART-e-2"))
         {
            dicSupportedCBNameEnum.Add("SMART-e-2", EDevice.SMART_2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMART-2-KB"))
         {
            dicSupportedCBNameEnum.Add("SMART-2-KB", EDevice.SMART_2_KB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMART-e-2-KB"))
         {
            dicSupportedCBNameEnum.Add("SMART-e-2-KB", EDevice.SMART_2_KB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMART-e+-2-KB"))
         {
            dicSupportedCBNameEnum.Add("SMART-e+-2-KB", EDevice.SMART_2_KB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("LIBERTY"))
         {
            dicSupportedCBNameEnum.Add("LIBERTY", EDevice.LIBERTY);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("FRAMEcontrol-SFS"))
         {
            dicSupportedCBNameEnum.Add("FRAMEcontrol-SFS", EDevice.SIMPLICITYframe);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("VICI-ABF"))
         {
            dicSupportedCBNameEnum.Add("VICI-ABF", EDevice.VICI_ABF);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-1", EDevice.SMARTneo);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-2", EDevice.SMARTneo);
         }
         // CBC-OV-1 and CBC-OV-2 are also display names of SMARTneoV2 further down. They are added
         // here first, so the guarded adds below leave them mapped to SMARTneo.
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-OV-1"))
         {
            dicSupportedCBNameEnum.Add("CBC-OV-1", EDevice.SMARTneo);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-OV-2"))
         {
            dicSupportedCBNameEnum.Add("CBC-OV-2", EDevice.SMARTneo);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-KB-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-KB-1", EDevice.SMARTneoKB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-KB-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-KB-2", EDevice.SMARTneoKB);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-sga-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-sga-1", EDevice.SMARTneoSga);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-sga-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-sga-2", EDevice.SMARTneoSga);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-pro-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-pro-1", EDevice.SMARTneoPro);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-pro-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-pro-2", EDevice.SMARTneoPro);
         }
         // Like the CBC-OV names above, CBC-pro-OV-1 and CBC-pro-OV-2 are added here first and
         // stay mapped to SMARTneoPro when the SMARTneoProV2 block tries to add them again.
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-pro-OV-1"))
         {
            dicSupportedCBNameEnum.Add("CBC-pro-OV-1", EDevice.SMARTneoPro);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-pro-OV-2"))
         {
            dicSupportedCBNameEnum.Add("CBC-pro-OV-2", EDevice.SMARTneoPro);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-pro-KB-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-pro-KB-1", EDevice.SMARTneoKBPro);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-pro-KB-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-pro-KB-2", EDevice.SMARTneoKBPro);
         }
         // The single-hall names of the pro family map to SMARTneoPro itself, which matches the
         // display table.
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-pro-sga-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-pro-sga-1", EDevice.SMARTneoPro);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo-pro-sga-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo-pro-sga-2", EDevice.SMARTneoPro);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-1", EDevice.SMARTneoV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-2", EDevice.SMARTneoV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-OV-1"))
         {
            dicSupportedCBNameEnum.Add("CBC-OV-1", EDevice.SMARTneoV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-OV-2"))
         {
            dicSupportedCBNameEnum.Add("CBC-OV-2", EDevice.SMARTneoV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-KB-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-KB-1", EDevice.SMARTneoKBV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-KB-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-KB-2", EDevice.SMARTneoKBV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-sga-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-sga-1", EDevice.SMARTneoSgaV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-sga-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-sga-2", EDevice.SMARTneoSgaV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-pro-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-pro-1", EDevice.SMARTneoProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-pro-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-pro-2", EDevice.SMARTneoProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-pro-OV-1"))
         {
            dicSupportedCBNameEnum.Add("CBC-pro-OV-1", EDevice.SMARTneoProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("CBC-pro-OV-2"))
         {
            dicSupportedCBNameEnum.Add("CBC-pro-OV-2", EDevice.SMARTneoProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-KB-pro-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-KB-pro-1", EDevice.SMARTneoKBProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-KB-pro-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-KB-pro-2", EDevice.SMARTneoKBProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-pro-sga-1"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-pro-sga-1", EDevice.SMARTneoProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo2G-pro-sga-2"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo2G-pro-sga-2", EDevice.SMARTneoProV2);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("SMARTneo3G"))
         {
            dicSupportedCBNameEnum.Add("SMARTneo3G", EDevice.SMARTneo3G);
         }
         if (!dicSupportedCBNameEnum.ContainsKey("COMPACTneo"))
         {
            dicSupportedCBNameEnum.Add("COMPACTneo", EDevice.COMPACTneo);
         }
         // rm unknown/empty entries
         if (dicSupportedCBVariantName.ContainsKey(EInternalProductType.NotDefined))
         {
            // Strips placeholder product types from the variant table handed out through the out
            // parameter. The per-device summary was built before this step, so this removal does
            // not change it.
            dicSupportedCBVariantName.Remove(EInternalProductType.NotDefined);
         }
         if (dicSupportedCBVariantName.ContainsKey(EInternalProductType.UNKNOWN))
         {
            dicSupportedCBVariantName.Remove(EInternalProductType.UNKNOWN);
         }

         // Returns the per-device summary. Both out parameters were assigned earlier, as the
         // language requires before any return.
         return dicSupportedCBTypeProdInfo;
      }
      ~UnknownXCPOnUARTControlbox() { }
      #endregion "GENERELL"

      #region "CB ASSEMBLIES"

      /// <summary>
      /// A static list of device classifications, built anew on each get, so a caller can change
      /// the returned list without affecting later reads. It is written out separately from
      /// GetSupportedProducts, and every entry uses the XCPDevices class and false for the last
      /// argument.
      /// </summary>
      public static List<SDeviceClassification> SupportedDevices
      {
         get
         {
            return new List<SDeviceClassification>
            {
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.BasicS, EDevice.BasicS, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.CBCSUSPA, EDevice.CBCRenlatix, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.COMPACT_2, EDevice.COMPACT_2, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.COMPACT_3, EDevice.COMPACT_3, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.CBCKB, EDevice.CBCKB, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_2, EDevice.SMART_2, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_2, EDevice.SMART_2_KB, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.Flex_B, EDevice.FLEXBasic, EProductLine.HOME_CARE, EFWPlatformType.HOME_CARE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.Flex_C, EDevice.FLEXComfort, EProductLine.HOME_CARE, EFWPlatformType.HOME_CARE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.Flex_LAZ, EDevice.CBCLAZBOY, EProductLine.HOME_CARE, EFWPlatformType.HOME_CARE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.LIBERTY, EDevice.LIBERTY, EProductLine.HOME_CARE, EFWPlatformType.HOME_CARE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SIMPLICITYframe, EDevice.SIMPLICITYframe, EProductLine.HOME_CARE, EFWPlatformType.HOME_MODULEKIT, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO, EDevice.SMARTneo, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO, EDevice.SMARTneoKB, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_PRO, EDevice.SMARTneoPro, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_PRO, EDevice.SMARTneoKBPro, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_2G, EDevice.SMARTneoV2, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_2G, EDevice.SMARTneoKBV2, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_PRO_2G, EDevice.SMARTneoProV2, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_PRO_2G, EDevice.SMARTneoKBProV2, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.VICI_ABF, EDevice.VICI_ABF, EProductLine.HOME_CARE, EFWPlatformType.HOME_CARE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.SMART_NEO_3G, EDevice.SMARTneo3G, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false),
               new SDeviceClassification(EDeviceClasses.XCPDevices, EInternalProductType.COMPACT_NEO, EDevice.COMPACTneo, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false)
            };
         }
      }

      /// <summary>
      /// Forwards to the static property, so the same bootloader set is available with or without
      /// an instance.
      /// </summary>
      public override EBootloaderClasses SupportedBootloader
      {
         get { return SupportedBootloaderStatic; }
      }

      public static EBootloaderClasses SupportedBootloaderStatic
      {
         get
         {
            // Both bootloader classes are combined into one value with a bitwise OR.
            return EBootloaderClasses.LD__R8C_STM32_FM4_STM8 | EBootloaderClasses.MISADEX_UART;
         }
      }

      #endregion "CB ASSEMBLIES"

      /// <summary>
      /// Resets the port for a fresh exchange. Pending bytes in both directions are dropped, DTR is
      /// lowered, and the port is set to 115200 baud, 8 data bits, no parity and one stop bit. Any
      /// exception from the wrapper is logged as critical and returned as an EXCEPTION error
      /// instead of being thrown. The private IsAlive calls this at the start of every connection
      /// check, so each check starts from these settings.
      /// </summary>
      public override SCommunicationError InitSerialInterface()
      {
         try
         {
            Serial.DiscardOutBuffer();
            Serial.DiscardInBuffer();

            // DTR low is the idle state; the private IsAlive raises DTR only while a burst is
            // being sent.
            Serial.DtrEnable = false;

            Serial.BaudRate = 115200;
            Serial.Parity = Parity.None;
            Serial.DataBits = 8;
            Serial.StopBits = StopBits.One;
            // The port timeouts are copied from the base-class fields iTimeoutRead and
            // iTimeoutWrite as they stand at the moment of this call.
            Serial.ReadTimeout = this.iTimeoutRead;
            Serial.WriteTimeout = this.iTimeoutWrite; // to ensure even in case of an unwanted read that we do not end up in a deadlock

         }
         catch (Exception ex)
         {
            ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, ex);

            return new SCommunicationError(ECommunicationError.EXCEPTION, ex);
         }
         return new SCommunicationError(ECommunicationError.NO_ERROR);
      }

      /// <summary>
      /// Sends a connect burst. DTR is raised, the connect command is repeated enough times to fill
      /// BURST_DURATION (52) at the current baud rate, and the data retries are set to 0. Returns
      /// true only if XCPConnect reports no error.
      /// </summary>
      public override bool SendBurst()
      {
         int intBurstLength = BURST_DURATION;

         ShowAndLogDebugMessage("SendBurst()", EDebugLevel.VERBOSE);

         if (IsAlive(true, intBurstLength, -1, -1))
         {
            return true;
         }

         return false;
      }

      /// <summary>
      /// Plain connection check without a burst. It sets TransferRetriesData to 3 and uses
      /// ConnectionCheckTimeout as the read timeout.
      /// </summary>
      public override bool IsOnline()
      {
         if (IsAlive(false, -1, 3, -1))
         {
            return true;
         }

         return false;
      }

      /// <summary>
      /// The default check includes the burst fallback.
      /// </summary>
      public override bool IsAlive()
      {
         return IsAlive(true);
      }

      /// <summary>
      /// With bSendBurst true, the check escalates. It first sends one quiet probe with zero
      /// retries. If that fails it sends a burst through SendBurst, and if that fails too it pauses
      /// 160 ms and sends a last quiet probe. The first success returns true. With bSendBurst
      /// false, only the single quiet probe runs. The finally block logs the elapsed milliseconds
      /// on every path, early returns included.
      /// </summary>
      public bool IsAlive(bool bSendBurst)
      {
         DateTime start = DateTime.Now;
         try
         {
            if (bSendBurst)
            {
               if (IsAlive(false, -1, 0, -1))
               {
                  return true;
               }

               if (SendBurst())
               {
                  return true;
               }

               Thread.Sleep(160);

               ShowAndLogDebugMessage("IsAlive()", EDebugLevel.VERBOSE);

               // The last attempt uses a 40 ms read timeout, shorter than the 100 ms
               // ConnectionCheckTimeout, with 20 retries instead of 0.
               if (IsAlive(false, -1, 20, 40))
               {
                  return true;
               }
            }
            else
            {
               return IsAlive(false, -1, 0, -1);
            }
         }
         finally
         {
            ShowAndLogDebugMessage("IsAlive(): Time [ms]: " + ((int)DateTime.Now.Subtract(start).TotalMilliseconds).ToString(), EDebugLevel.INFORMATION);
         }
         return false;
      }

      /// <summary>
      /// Core connection probe. It resets the port, saves ReadTimeout and the three retry settings,
      /// applies temporary ones, sends the XCP connect command one or more times, and then restores
      /// the saved settings before it judges the result. A negative intTimeout or
      /// intNumberOfRetries selects ConnectionCheckTimeout or TRANSFER_RETRIES_CONNECTION_CHECK
      /// (2). intBurstLength matters only when bSendBurst is true.
      /// </summary>
      private bool IsAlive(bool bSendBurst, int intBurstLength, int intNumberOfRetries, int intTimeout)
      {
         SCommunicationError oLastCommError = new SCommunicationError(ECommunicationError.NO_ERROR);

         oLastCommError = InitSerialInterface();

         // A port that cannot be set up counts as not alive. No settings have been changed yet at
         // this point.
         if (oLastCommError.IsError)
         {
            return false;
         }

         // backup settings
         int iTmpReadTimeout = this.ReadTimeout;
         int iTmpTransferRetriesRawPacket = this.TransferRetriesRawPacket;
         int iTmpTransferRetriesData = this.TransferRetriesData;
         bool bTmpTransferRetriesDataOnErrorReturn = this.TransferRetriesDataOnErrorReturn;

         // set temporary settings
         try
         {
            if (intTimeout >= 0)
            {
               this.ReadTimeout = intTimeout;
            }
            else
            {
               this.ReadTimeout = ConnectionCheckTimeout;
            }
         }
         catch (Exception)
         {
            // If setting ReadTimeout throws, nothing else has been changed yet, so returning here
            // leaves the current settings as they were.
            return false;
         }
         // Raw packet retries are switched off during the check so that a wait timeout in
         // ReadRawXCPPacket ends the read at once: with TransferRetriesRawPacket at 0, the first
         // timeout sets bRetryExhausted, because 0 >= 0.
         this.TransferRetriesRawPacket = 0;
         if (intNumberOfRetries >= 0)
         {
            this.TransferRetriesData = intNumberOfRetries;
         }
         else
         {
            this.TransferRetriesData = TRANSFER_RETRIES_CONNECTION_CHECK;
         }
         // During the check, error replies are retried instead of ending the TransferData loop
         // early.
         this.TransferRetriesDataOnErrorReturn = true;
         if (bSendBurst)
         {
            Serial.DtrEnable = true; // activate burst
         }

         int iCommandCounter;
         // Burst sizing works like this. baud/1000 is bits per millisecond; times the burst length
         // gives bits; dividing by 10 gives bytes at 10 bits each (start, 8 data, stop); dividing
         // by the per-command count and rounding up gives the number of commands. At 115200 baud
         // and 52 ms that is 115.2 × 52 / 10 = 599.04 bytes. With a per-command count of 5 this
         // would be 119.8, so 120 commands.
         if (bSendBurst && (intBurstLength > 0))
         {
            int iTotalNumberOfBitSentPerCommand = 1 + CMD_CONNECT.Length + 1 + 1;
            int iBaudRate = Serial.BaudRate;

            try
            {
               iCommandCounter = (int)Math.Round(Math.Ceiling(Math.Abs((double)iBaudRate / 1000 * intBurstLength / 10 / iTotalNumberOfBitSentPerCommand)));

               this.TransferRetriesData = 0; // to save the time of a read timeouts (caused by the missing answers in that way)
            }
            catch (Exception)
            {
               // If the arithmetic throws, a single connect command is sent instead.
               // TransferRetriesData then keeps the temporary value set above, because the line
               // that zeroes it was not reached.
               iCommandCounter = 1;
            }
         }
         else
         {
            iCommandCounter = 1;
         }
         // iCommandCounter is the burst count handed to the connect routine. It is 1 unless a
         // burst with a positive length was requested.
         oLastCommError = XCPConnect(this.oConnectMode, out this.SConnectInfo, iCommandCounter); // real send burst
         // force burst off (e.g. for disconnect timedout)
         if (bSendBurst)
         {
            Serial.DtrEnable = false; // deactivate burst
         }

         // reset to backup settings
         try
         {
            // Restoring happens before the result is checked, so a failed probe still puts the
            // saved timeout and retry settings back.
            this.ReadTimeout = iTmpReadTimeout;
         }
         catch (Exception ex2)
         {
            ShowAndLogDebugMessage("Set ReadTimeout", EDebugLevel.CRITICAL, ex2);
            return false;
         }
         this.TransferRetriesRawPacket = iTmpTransferRetriesRawPacket;
         this.TransferRetriesData = iTmpTransferRetriesData;
         this.TransferRetriesDataOnErrorReturn = bTmpTransferRetriesDataOnErrorReturn;

         // evaluate connection check result
         if (oLastCommError.IsError)
         {
            return false;
         }

         return true;
      }

      /// <summary>
      /// Sends aBurstData repeated enough times to keep the line busy for iBurstDuration
      /// milliseconds at the port's current framing, and then reports NO_ERROR whatever the
      /// transfer returned. The bit count per byte is 1 start bit, the data bits, one parity bit
      /// unless parity is None, and two stop bits for StopBits.Two or one stop bit otherwise.
      /// </summary>
      public SCommunicationError SendBurstFritz(int iBurstDuration, byte[] aBurstData)
      {
         int iTotalBitsSentPerCommand;
         double dSentSignalTimeFrame;
         int iCommandsCountCalculated;
         List<byte> aBurstDataList;
         byte[] aRecieveBuffer;

         iTotalBitsSentPerCommand = 1;
         iTotalBitsSentPerCommand += Serial.DataBits;
         if (Serial.Parity != Parity.None)
         {
            iTotalBitsSentPerCommand++;
         }
         if (Serial.StopBits == StopBits.Two)
         {
            iTotalBitsSentPerCommand += 2;
         }
         else
         {
            iTotalBitsSentPerCommand++;
         }

         // Seconds per byte on the wire; at 115200 baud with 8N1 framing (10 bits) that is about
         // 86.8 microseconds.
         dSentSignalTimeFrame = (1.0 / Serial.BaudRate) * iTotalBitsSentPerCommand;

         // The bytes needed are the duration divided by the frame time, rounded; that count is
         // divided by the pattern length and rounded up. For example, 52 ms at 115200 8N1 gives
         // 0.052 × 11520 = 599.04, which rounds to 599 bytes. A 4-byte pattern then needs 149.75
         // copies, so 150 copies and 600 bytes in all.
         iCommandsCountCalculated = (int)Math.Round(Math.Ceiling(Math.Round(iBurstDuration / 1000.0 / dSentSignalTimeFrame) / aBurstData.Length));

         // load burst data
         aBurstDataList = new List<byte>();
         for (int i = 0; i < iCommandsCountCalculated; i++)
         {
            aBurstDataList.AddRange(aBurstData);
         }

         // tranfer burst & ignore error
         aRecieveBuffer = new byte[1];
         // Passes the whole repeated buffer in one call, with an expected reply length of 0.
         TransferRawPacket(aBurstDataList.ToArray(), aBurstDataList.Count, out aRecieveBuffer, 0);

         return new SCommunicationError(ECommunicationError.NO_ERROR);
      }

      /// <summary>
      /// Reads one reply frame of the form length byte, payload, checksum. It first asks for a
      /// single byte. When that first byte arrives, its value plus one becomes the next read size,
      /// so a length byte of 3 leads to a 4-byte read and a 5-byte result. A length byte of 0 still
      /// reads one more byte, the checksum. The outer finally sets the out buffer, so it holds
      /// whatever was collected even when an error or a timeout is returned.
      /// </summary>
      internal override SCommunicationError ReadRawXCPPacket(out byte[] aPacketToReceiveBuf)
      {
         // Read packet as Connect command and receive response
         List<byte> aPacketToReceiveFinal = new List<byte>();
         int iBytesReceived = 0;
         bool bRetryExhausted = false;

         int iBytesToReceive = 1;
         try
         {
            int iReceiveRetries = 0;

            // The loop ends when the second read completes, which sets iBytesToReceive to 0, or
            // when a wait times out with no retries left.
            while ((iBytesToReceive > 0) && !bRetryExhausted)
            {
               byte[] aPacketToReceiveItem = new byte[iBytesToReceive];

               // A negative result from WaitForBytesReceived is treated as a timeout and counted
               // as a retry; zero or more goes on to read.
               long ulBytesReceived = WaitForBytesReceived(iBytesToReceive);

               if (ulBytesReceived >= 0)
               {
                  ShowAndLogDebugMessage("ReadRawXCPPacket(): BytesToRead : " + Serial.BytesToRead, EDebugLevel.VERBOSE);
                  // This only logs an overflow warning; reading goes on as normal.
                  if (Serial.BytesToRead > Serial.ReadBufferSize)
                  {
                     ShowAndLogDebugMessage(">>>>  ReadRawXCPPacket() BUFFER EXCEEDED!!! Max: " + Serial.ReadBufferSize, EDebugLevel.WARNING);
                  }

                  try
                  {
                     // A read timeout returns TIMEOUT at once without using the retry count. The
                     // finally below and the outer finally still run, so the out buffer receives
                     // the bytes gathered so far.
                     iBytesReceived = Serial.Read(out aPacketToReceiveItem, 0, iBytesToReceive);
                  }
                  catch (TimeoutException)
                  {
                     // nothing was recieved yet - BYTEBUFFER/FIFO is empty probably
                     return new SCommunicationError(ECommunicationError.TIMEOUT);
                  }
                  finally
                  {
                     // This runs after both a success and a timeout. A full read is appended; a
                     // short read is only logged, and the same size is requested again on the next
                     // pass.
                     if (iBytesReceived == iBytesToReceive)
                     {
                        if ((aPacketToReceiveFinal.Count == 0) && (iBytesReceived == 1))
                        {
                           iBytesToReceive = aPacketToReceiveItem[0] + 1; // +1 because of CHECKSUM
                        }
                        else
                        {
                           ShowAndLogDebugMessage("ReadRawXCPPacket(): ToRecieve: " + (iBytesToReceive + 1) + " / Received: " + (iBytesReceived + 1), EDebugLevel.INFORMATION);
                           iBytesToReceive = 0;
                        }
                        aPacketToReceiveFinal.AddRange(aPacketToReceiveItem);
                     }
                     else
                     {
                        // iBytesReceived is zero ... nothing was recieved yet ... should not happen (see above)
                        ShowAndLogDebugMessage("ReadRawXCPPacket(): iBytesReceived <> iBytesToReceive: ToRecieve: " + (iBytesToReceive + 1) + " / Received: " + (iBytesReceived + 1), EDebugLevel.INFORMATION);
                     }
                  }
               }
               else
               {
                  ShowAndLogDebugMessage("ReadRawXCPPacket(): Receive-timeout of " + this.iTimeoutRead + "ms exceeded.", EDebugLevel.ERROR);
                  // Exhaustion is decided before the counter is incremented. With
                  // TransferRetriesRawPacket at 2, timeouts on counts 0, 1 and 2 give false, false
                  // and true, so the third timeout ends the loop. The counter is not reset after a
                  // good read, so timeouts count across the whole packet.
                  bRetryExhausted = (iReceiveRetries >= this.TransferRetriesRawPacket);
                  iReceiveRetries++;
               }
               if (iReceiveRetries < this.iTransferRetriesRawPacket)
               {
                  ShowAndLogDebugMessage("ReadRawXCPPacket(): Retry " + (iReceiveRetries + 1), EDebugLevel.VERBOSE);
               }
            }
         }
         catch (Exception e)
         {
            // Any other exception is logged and returned as EXCEPTION; the outer finally still
            // fills the out buffer.
            ShowAndLogDebugMessage("", EDebugLevel.CRITICAL, e);
            return new SCommunicationError(ECommunicationError.EXCEPTION, e);
         }
         finally
         {
            aPacketToReceiveBuf = aPacketToReceiveFinal.ToArray();
         }

         // Exhaustion takes precedence over partial data. Otherwise the error value carries the
         // total byte count, with the length byte and the checksum included.
         if (bRetryExhausted)
         {
            return new SCommunicationError(ECommunicationError.RETRY_COUNT_EXHAUSTED);
         }

         return new SCommunicationError(ECommunicationError.NO_ERROR, aPacketToReceiveBuf.Length);
      }

      /// <summary>
      /// Frames and sends a command, then validates the reply. The outgoing frame is the length
      /// byte, the payload and a checksum over both. The reply must be exactly iDataBytesToReceive
      /// + 2 bytes, with a matching length byte and checksum. On success only the payload is copied
      /// into aDataToReceive, and the error value carries its length. The first good reply, or any
      /// result when no reply is expected, ends the retry loop.
      /// </summary>
      internal override SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive, int intBurstCount)
      {
         SCommunicationError oLastCommError = new SCommunicationError(ECommunicationError.NO_ERROR);
         SPacketInfo oPacketInfoError = new SPacketInfo(this.DeviceClassType);
         byte[] aDataToSendBuffer;
         byte[] aDataToReceiveBuffer;
         int iBytesReceived = 0;
         int iRealDataBytesReceived = 0;
         bool blnReceiveError = false;
         bool blnReceivePacketLengthError = false;
         bool blnReceiveInvalidPacketLengthError = false;
         bool blnReceiveInvalidChecksumError = false;

         // Allocated at the requested size before any checks, so the out parameter is set even on
         // the early error returns.
         aDataToReceive = new byte[iDataBytesToReceive];
         // A burst count of zero or less means one copy. Any port other than a serial port, or a
         // failure while reading the port type, also forces one copy.
         if (intBurstCount <= 0)
         {
            intBurstCount = 1;
         }
         try
         {
            if (Serial.PortType != Wrapper.Base.DataTypes.EPortType.SERIALPORT)
            {
               intBurstCount = 1;
            }
         }
         catch (Exception)
         {
            intBurstCount = 1;
         }

         // The send length must fit in the single length byte, 0 to 255; the receive length is
         // capped at 254.
         if ((iDataBytesToSend < 0) || (iDataBytesToSend > 255))
         {
            return new SCommunicationError(ECommunicationError.WRONG_DATALENGTH);
         }
         else if ((iDataBytesToReceive < 0) || (iDataBytesToReceive > 254))
         {
            return new SCommunicationError(ECommunicationError.WRONG_DATALENGTH);
         }

         // The expected raw reply size is the payload plus 2 for the length byte and the checksum,
         // so 4 payload bytes mean a 6-byte read. A value of 0 means no reply is awaited, and the
         // loop below returns after the first send.
         if (iDataBytesToReceive > 0)
         {
            iBytesReceived = iDataBytesToReceive + 1 + 1;
            aDataToReceiveBuffer = new byte[iBytesReceived];
         }
         else
         {
            iBytesReceived = 0;
            aDataToReceiveBuffer = null;
         }

         // For example, the payload {0x10, 0x20} becomes [0x02, 0x10, 0x20, cs], where cs is
         // CalculateCheckSum over the first three bytes. With a burst count of 3, that 4-byte
         // frame is repeated back to back into a 12-byte buffer.
         if (iDataBytesToSend > 0)
         {
            aDataToSendBuffer = new byte[iDataBytesToSend + 1 + 1];
            aDataToSendBuffer[0] = (byte)iDataBytesToSend;
            Array.Copy(aDataToSend, 0, aDataToSendBuffer, 1, iDataBytesToSend);
            aDataToSendBuffer[aDataToSendBuffer.Length - 1] = ControlBoxXCP.CalculateCheckSum(aDataToSendBuffer, aDataToSendBuffer.Length - 1);

            if (intBurstCount > 0)
            {
               byte[] aDataToSendBufferBurst = new byte[intBurstCount * aDataToSendBuffer.Length];
               for (int i = 0; i < intBurstCount; i++)
               {
                  Array.Copy(aDataToSendBuffer, 0, aDataToSendBufferBurst, i * aDataToSendBuffer.Length, aDataToSendBuffer.Length);
               }
               aDataToSendBuffer = aDataToSendBufferBurst;
            }
         }
         else
         {
            aDataToSendBuffer = new byte[0];
         }

         // When RaiseDoEvents is set, the GUI gets one update before the exchange starts.
         if (RaiseDoEvents)
         {
            Communication.GUIUpdate();
         }

         // Runs TransferRetriesData + 1 times, so a setting of 2 gives up to three sends.
         for (int i = 0; i <= this.TransferRetriesData; i++)
         {
            ShowAndLogDebugMessage("TransferData(): SEND , send " + aDataToSendBuffer[0] + ", dump", EDebugLevel.RAW_DEVICE, aDataToSendBuffer);
            oLastCommError = TransferRawPacket(aDataToSendBuffer, aDataToSendBuffer.Length, out aDataToReceiveBuffer, iBytesReceived);
            iRealDataBytesReceived = oLastCommError.AffectedDataBytesOrElements;
            // Uses the packet info carried by the error value when there is one, and otherwise a
            // blank info for this device class, so the checks below always have an object to read.
            oPacketInfoError = oLastCommError.HasInternalPacketInfo ? oLastCommError.InternalPacketInfo : new SPacketInfo(this.DeviceClassType);

            // With no reply expected, the raw transfer result is returned as it is after the first
            // send, without retries.
            if (iBytesReceived == 0)
            {
               return oLastCommError;
            }
            else if (oPacketInfoError.PacketType == EPacketType.ERROR_MESSAGE)
            {
               // Error packets with code 68 are still treated as errors and retried, but they are
               // not logged as warnings.
               if (Convert.ToByte(oPacketInfoError.ErrorCode) != 68)
               {
                  ShowAndLogDebugMessage("TransferData(): Error packet received: " + oPacketInfoError.ToString(), EDebugLevel.WARNING);
               }

               blnReceiveError = true;

               // Unless TransferRetriesDataOnErrorReturn is set, an error reply ends the retries
               // at once. The private IsAlive sets it, so connection checks keep retrying.
               if (!this.TransferRetriesDataOnErrorReturn)
               {
                  break;
               }
            }
            else
            {
               blnReceiveError = false;

               // Three checks run in turn: the raw byte count, then the length byte against the
               // requested payload size, then the trailing checksum over all the bytes before it.
               // A failure sets its flag, logs the dump and moves on to the next attempt.
               if (iRealDataBytesReceived == iBytesReceived)
               {
                  blnReceiveInvalidPacketLengthError = false;

                  if (aDataToReceiveBuffer[0] == iDataBytesToReceive)
                  {
                     blnReceiveInvalidChecksumError = false;

                     if (aDataToReceiveBuffer[aDataToReceiveBuffer.Length - 1] == ControlBoxXCP.CalculateCheckSum(aDataToReceiveBuffer, aDataToReceiveBuffer.Length - 1))
                     {
                        // The payload starts after the length byte and leaves out the checksum,
                        // hence the offset of 1 and the length of received bytes minus 2.
                        blnReceiveInvalidChecksumError = false;

                        // Copy data
                        Array.Copy(aDataToReceiveBuffer, 1, aDataToReceive, 0, iRealDataBytesReceived - 2);

                        ShowAndLogDebugMessage("TransferData(): RECEIVE , receive " + aDataToReceiveBuffer[0] + ", dump", EDebugLevel.RAW_DEVICE, aDataToReceiveBuffer);
                        return new SCommunicationError(ECommunicationError.NO_ERROR, iRealDataBytesReceived - 2);
                     }
                     else
                     {
                        blnReceiveInvalidChecksumError = true;

                        ShowAndLogDebugMessage("TransferData(): Invalid Checksum. RECEIVE ", EDebugLevel.ERROR, aDataToReceiveBuffer);
                     }
                  }
                  else
                  {
                     blnReceiveInvalidPacketLengthError = true;

                     ShowAndLogDebugMessage("TransferData(): Invalid packet-length. Expected " + iDataBytesToReceive + ", received " + aDataToReceiveBuffer[0] + "(" + (aDataToReceiveBuffer.Length - 1) + "), dump", EDebugLevel.ERROR, aDataToReceiveBuffer);
                  }
               }
               else
               {
                  blnReceivePacketLengthError = true;

                  ShowAndLogDebugMessage("TransferData(): Invalid number of bytes received. Expected " + iBytesReceived + ", received " + iRealDataBytesReceived + ", dump", EDebugLevel.ERROR, aDataToReceiveBuffer);
               }
            }

            if (i < this.iTransferRetriesData)
            {
               ShowAndLogDebugMessage("TransferData(): Retry " + (i + 1), EDebugLevel.VERBOSE);
            }
         }

         // ERROR HANDLING
         if (oLastCommError.IsError)
         {
            // After all attempts, the result is chosen in a fixed order: a transport error from
            // the last raw transfer, then an error reply, a wrong byte count, a wrong length byte
            // and finally a bad checksum.
            return oLastCommError;
         }
         else if (blnReceiveError)
         {
            // The code of the last error packet is carried both as a typed specifier and inside
            // the packet info.
            return new SCommunicationError(ECommunicationError.RECEIVE_ERRORPACKET, new SCommunicationError.SErrorSpecifier<EXCPErrorPacketCode>((EXCPErrorPacketCode)oPacketInfoError.ErrorCode), oPacketInfoError);
         }
         else if (blnReceivePacketLengthError)
         {
            return new SCommunicationError(ECommunicationError.RECEIVE_PACKETLENGTH, oPacketInfoError);
         }
         else if (blnReceiveInvalidPacketLengthError)
         {
            return new SCommunicationError(ECommunicationError.RECEIVE_INVALIDPACKETLENGTH, oPacketInfoError);
         }
         else if (blnReceiveInvalidChecksumError)
         {
            return new SCommunicationError(ECommunicationError.RECEIVE_INVALIDCHECKSUM, oPacketInfoError);
         }

         // Copy data
         return new SCommunicationError(ECommunicationError.NO_ERROR, iRealDataBytesReceived);
      }

      #region "XCP zCOMMANDS"

      // Overloading: methods are differentiated via the complete signature ( = parameters (including types))
      internal override SCommunicationError UnlockProtectedRessource(ERESOURCE ERessourceToUnlock)
      {
         // Unlocks with the class's shared SEED_PATTERN and the standard XCP seed type. Derived
         // classes can reach SEED_PATTERN because it is internal protected static.
         return XCPUnlockProtectedRessource(ERessourceToUnlock, SEED_PATTERN, ESeedType.STANDARDXCP);
      }

      /// <summary>
      /// Sealed, so derived classes cannot replace it. On success the returned info is copied with
      /// the UART-specific fields set (XCP device class, UART bus, no CAN, dongle support, secret
      /// level shown) and cached in ControlboxVersionInfo. On failure the error is returned and
      /// nothing is cached.
      /// </summary>
      public sealed override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
      {
         SCommunicationError oCommunicationError = GetVersionInternal(out SVersionInfo);

         if (!oCommunicationError.IsError)
         {
            SVersionInfo = new StructVersionInfo(SVersionInfo)
            {
               DeviceClass = EDeviceClasses.XCPDevices,
               CANDevice = false,
               BusType = EBUSType.UART,
               DongleSupport = true,
               ShowSecretLevel = true
            };

            ControlboxVersionInfo = SVersionInfo;
         }

         return oCommunicationError;
      }

      /// <summary>
      /// Both S0 commands report NO_ERROR without sending anything to the device.
      /// </summary>
      public override SCommunicationError SendS0ResetCommand()
      {
         return new SCommunicationError(ECommunicationError.NO_ERROR);
      }

      public override SCommunicationError SendS0ReloadDefault()
      {
         return new SCommunicationError(ECommunicationError.NO_ERROR);
      }

      #endregion "XCP COMMANDS"
     
      #region "CONST VARIABLE"

      /// <summary>
      /// Timeouts in milliseconds: read, write and connection check are 100, beginning a parameter
      /// download 200, entering the bootloader 500 and a parameter commit 1000.
      /// </summary>
      private const int TIMEOUT_READ = 100;
      private const int TIMEOUT_WRITE = 100;
      private const int TIMEOUT_CONNECTION_CHECK = 100;
      private const int TIMEOUT_BEGIN_PARAMETER_DOWNLOAD = 200;
      private const int TIMEOUT_PARAMETER_COMMIT = 1000;
      private const int TIMEOUT_ENTER_BOOTLOADER = 500;
      /// <summary>
      /// Data retries used by connection checks when no count is given.
      /// </summary>
      private const int TRANSFER_RETRIES_CONNECTION_CHECK = 2;
      /// <summary>
      /// Burst length in milliseconds used by SendBurst; at 115200 baud it covers about 599 bytes
      /// on the wire.
      /// </summary>
      private const int BURST_DURATION = 52;
      /// <summary>
      /// Static and shared by every instance; UnlockProtectedRessource passes it as the seed
      /// pattern.
      /// </summary>
      internal protected static byte[] SEED_PATTERN = new byte[] { 0x00, 0x00, 0x00, 0x00 };

      #endregion "CONST VARIABLE"

      #endregion "CONTROLBOX"
   }
}
