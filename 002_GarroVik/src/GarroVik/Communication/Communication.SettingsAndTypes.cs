/*
 * Holds the communication layer's static configuration and shared types. Debug and trace switches
 * are read from application settings once, when the type initializes, and each seeds a public
 * settable property, so code can override the configured value at run time without touching the
 * stored setting. Also defined here are the error-logging flag set, two marker attributes whose
 * use triggers a compiler warning, the status codes published through CommInfoUpdateDelegate, and
 * the handler shape for port and device events.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Interfaces;
using System;
using System.ComponentModel;
using Debug = GarroVik.Communication.Base.DataTypes.Debug;

namespace GarroVik.Communication
{
     public partial class Communication : IDeviceDetection
     {
          /// <summary>
          /// Name used to tag this class's debug output.
          /// </summary>
          private static readonly string C_DEBUG_NAME = "COMMUNICATION";

          /// <summary>
          /// Read under the key Dbg_Verbose; EnableVerboseDebugOutput below starts from this value,
          /// and assigning the property later leaves this field unchanged.
          /// </summary>
          private static bool enableVerboseDebugOutputSetting = clsSettings.getConfigBoolean(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Dbg_Verbose", false, false);
          public static bool EnableVerboseDebugOutput { get; set; } = enableVerboseDebugOutputSetting;

          /// <summary>
          /// Same pattern for Dbg_TracePrint: the field keeps the configured value while
          /// EnableTracePrint can be switched at run time.
          /// </summary>
          private static bool enableTracePrintSetting = clsSettings.getConfigBoolean(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Dbg_TracePrint", false, false);
          public static bool EnableTracePrint { get; set; } = enableTracePrintSetting;

          /// <summary>
          /// Same pattern for Dbg_TraceLog, seeding EnableDBTraceLogging.
          /// </summary>
          private static bool enableDBTraceLoggingSetting = clsSettings.getConfigBoolean(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Dbg_TraceLog", false, false);
          public static bool EnableDBTraceLogging { get; set; } = enableDBTraceLoggingSetting;

          private static string sDBTraceLogFilePath = clsSettings.getConfigString(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Dbg_TraceLogFilePath", "", false);
          /// <summary>
          /// Plain field, not read from settings; it stays false until code assigns it.
          /// </summary>
          public static bool DBProcessbasedLogging = false;

          /// <summary>
          /// Starts at RAW_COM, the same name passed as the text for the Dbg_TraceLog_Level key
          /// below.
          /// </summary>
          private static Debug.EDebugLevel     oDBTraceLogLevel = Debug.EDebugLevel.RAW_COM;
          private static bool                  bTraceLevelInit = false;
          private static string                levelSetting = clsSettings.getConfigString(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Dbg_TraceLog_Level", "RAW_COM", false);
          private static EOverruleAllowBlock enOverwriteAllowBlockMode = EOverruleAllowBlock.Use_Settings;
          private static int iMaxExpectedNodes = -1;

          /// <summary>
          /// Values combine bitwise, so ALL is 3 and contains both DB (1) and CON (2), while OFF
          /// (0) sets no bit.
          /// </summary>
          [Flags]
          public enum ECommErrorLogging : int
          {
               OFF = 0,
               DB = 1,
               CON = 2,
               ALL = DB | CON
          }

          // this attribute can be used to create a compiler warning
          [Obsolete("Warning: On a multiple device bus system, e.g. LOGICDrive/XCPOnCAN use the property ControlBoxes to get access to the list of all connected devices instead of using this one.\n                 For backward compatibility this property (ControlBox) gives you access to the only one (on single device bus systems), or the first random found device on multiple device bus systems")]
          public class ControlBoxBusSystemWarningAttribute : Attribute
          {
               /// <summary>
               /// Parameterless and empty, so the attribute is applied without arguments; because
               /// the class carries Obsolete, every place it is applied produces that warning text
               /// at compile time.
               /// </summary>
               public ControlBoxBusSystemWarningAttribute()
               {
               }
          }

          // this attribute can be used to create a compiler warning
          [Obsolete("Warning: On a multiple device bus system, e.g. LDBootloaderCAN/XCPOnCAN use the property BootloaderList to get access to the list of all connected devices instead of using this one.\n                 For backward compatibility this property (ControlBox) gives you access to the only one (on single device bus systems), or the first random found device on multiple device bus systems")]
          public class BootloaderBusSystemWarningAttribute : Attribute
          {
               /// <summary>
               /// Works like the control box marker above, but its warning points to
               /// BootloaderList.
               /// </summary>
               public BootloaderBusSystemWarningAttribute()
               {
               }
          }

          /// <summary>
          /// Codes are grouped by tens: port states 1 to 4, device detection 10 to 15, bootloader
          /// detection 20 to 24, with CLEAR at 0.
          /// </summary>
          public enum ECommInfoUpdate
          {
               CLEAR = 0,

               PORT_DETECTION = 1, 
               PORT_CLOSED = 2,
               CLOSING_PORT = 3,
               BUS_COLLISION = 4,

               NO_DEVICE_DETECTED = 10,
               DEVICE_DETECTION = 11,
               DEVICE_DETECTED = 12,
               DEVICE_DETECTION_FAILED = 13,
               DEVICE_DETECTION_INVALID = 14,
               DEVICE_INFO_READOUT = 15,

               NO_BOOTLOADER_DETECTED = 20,
               BOOTLOADER_DETECTION = 21,
               BOOTLOADER_DETECTED = 22,
               BOOTLOADER_INFO_READOUT = 23,
               BOOTLOADER_DETECTION_FAILED = 24,

               // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
               SET_COMPORT2CONTROLBOXTITLEBAR = 28672,
          }
          /// <summary>
          /// Static and null until a caller assigns it; each call passes one update code and two
          /// strings.
          /// </summary>
          public static Action<ECommInfoUpdate, string, string> CommInfoUpdateDelegate = null;

          public delegate void PortDeviceEventHandler(object sender, GarroVik.Communication.Wrapper.DataTypes.PortDeviceEventArgs e);

          /// <summary>
          /// Hidden from IntelliSense yet still reachable from derived classes and from within this
          /// assembly; null until assigned.
          /// </summary>
          [EditorBrowsable(EditorBrowsableState.Never)]
          protected internal static byte[] oConnectEncr = null;
          public static bool LegacyDeviceDetection = false;
          /// <summary>
          /// Defaults to true rather than being read from settings.
          /// </summary>
          public static bool SortedPortNames { get; set; } = true;
          /// <summary>
          /// Read from the Allow_BlockMode key, likewise once at type initialization.
          /// </summary>
          private static bool allowBlockModeSetting = clsSettings.getConfigBoolean(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Allow_BlockMode", false, false);
          private static bool disableLLSetting = clsSettings.getConfigBoolean(Properties.Settings.Default, clsSettings.ESettingsSectionGroup.ApplicationSettings, "Disable_LL", false, false);
     }
}
