/*
 * Exposes one shared, lazily built instance that forwards device calls and event subscriptions to
 * a LOGIClinkAPINet.LOGIClink wrapper, which the private constructor creates from the folder
 * holding the assembly of Communication. Most public methods return LL_STATUS_NONE, with zeroed or
 * empty out values, when the wrapper is null; otherwise they return the wrapper's status
 * unchanged. Connect, Connect_Encrypted and Disconnect share padLock0 and a static reference
 * count, so the wrapper is disconnected only when the last connected user leaves. Every log call
 * goes through a chain of overloads that ends in Communication.ShowAndLogDebugMessage, with the
 * tag LL_API, the thread ID and message text whose building is deferred.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;

namespace GarroVik.Communication.Wrapper.LogicLink
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public sealed class LOGIClinkAPI
    {
        #region Singleton logic

        /// <summary>
        /// Tag handed to Communication.ShowAndLogDebugMessage as the first lazy argument on every
        /// log line from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "LL_API";

        /// <summary>
        /// ExecutionAndPublication runs the constructor at most once, even when several threads ask
        /// for the first instance together. If the constructor throws, Lazy caches that exception,
        /// and every later read of GetInstance rethrows it.
        /// </summary>
        private static Lazy<LOGIClinkAPI> oLOGIClinkApi = new Lazy<LOGIClinkAPI>(() => new LOGIClinkAPI(), LazyThreadSafetyMode.ExecutionAndPublication);

        /// <summary>
        /// Number of successful Connect or Connect_Encrypted calls not yet matched by Disconnect.
        /// It is static and changed only while padLock0 is held.
        /// </summary>
        private static int refcount = 0;

        /// <summary>
        /// Guards refcount and makes the wrapper's Connect, Connect_Encrypted and Disconnect calls
        /// run one at a time.
        /// </summary>
        private static readonly object padLock0 = new object();

        /// <summary>
        /// Set only in the constructor and cleared only in the finalizer; every null check in the
        /// API methods reads this field.
        /// </summary>
        private LOGIClinkAPINet.LOGIClink oWrapper;

        /// <summary>
        /// The only way to reach the instance, because the constructor is private; the first read
        /// runs the constructor through the Lazy above.
        /// </summary>
        internal static LOGIClinkAPI GetInstance { get => oLOGIClinkApi.Value; }

        private LOGIClinkAPI()
        {
            ShowAndLogDebugMessage(".ctor LOGIClinkAPINet.LOGIClink()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

            // The DLL folder is taken from the location of the assembly that defines
            // Communication, not from the working directory, so the wrapper looks beside that
            // assembly whatever the current directory is.
            string dllFolderPath = Path.GetDirectoryName(Assembly.GetAssembly(typeof(Communication)).Location);

            this.oWrapper = new LOGIClinkAPINet.LOGIClink(dllFolderPath);
            // Six callbacks are installed here, once, before any caller can subscribe to the
            // matching events. Height and displayed-error callbacks are left to
            // SetOnHandSetCallbacks.
            this.oWrapper.setOnScanCallback();
            this.oWrapper.setOnFwUpdateProgressCallback();
            this.oWrapper.setOnLINResponseCallback();
            this.oWrapper.setOnLINWakeUpCallback();
            this.oWrapper.setOnLINJumboCompleteCallback();
            this.oWrapper.setOnLINCrcMissmatchCallback();
            // Done once at construction, so every later direct-mode read uses this report size
            // unless something changes it.
            this.oWrapper.LINSetDirectReadReportSize(8);
        }

        ~LOGIClinkAPI()
        {
            ShowAndLogDebugMessage("LL_API finalizing",GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);

            // The null-conditional call covers a wrapper that was never assigned; clearing the
            // field afterwards makes later API calls take their LL_STATUS_NONE path.
            this.oWrapper?.Dispose();
            this.oWrapper = null;
            ShowAndLogDebugMessage("LL_API finalized", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
        }

        #endregion Singleton logic

        #region Debug helpers

        /// <summary>
        /// The caller-info attributes fill in the original call site. Because each overload passes
        /// filePath, memberName and callingLineNum on explicitly, the log shows where the message
        /// came from, not these helpers.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1 )
        {
            // The instance overloads log with no port, so null is passed as the port identifier.
            ShowAndLogDebugMessageStatic(s, iDebugLevel, null, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, Interfaces.IPortIdentifier port, Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps an already built string in a Lazy so every path ends in the single Lazy-based
            // overload.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, Interfaces.IPortIdentifier port, Exception e = null,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // The tag and thread ID are wrapped in Lazy too, so GetThreadID runs only if the
            // logger evaluates them.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()),
                s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel iDebugLevel, byte[] data,
            [CallerFilePath] string filePath = "",
            [CallerMemberName] string memberName = "",
            [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump runs inside the Lazy, so large buffers are formatted only when the
            // message is actually used. For example, { 0x0A, 0x1B } logs as "msg : 0A-1B", and a
            // null or empty array logs as "msg : null|empty".
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : "+ (data?.Length > 0 ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, null, null, filePath, memberName, callingLineNum);
        }

        #endregion Debug helpers

        #region API

        #region Event registration

        /// <summary>
        /// Each Register/Deregister pair adds or removes the handler directly on the wrapper's
        /// event. Callers must deregister the same delegate instance they registered, or the
        /// handler stays attached.
        /// </summary>
        public void RegisterScanCallback(EventHandler<LOGIClinkAPINet.ll_scan_result> oHandler)
        {
            oWrapper.ScanCBEvent += oHandler;
        }
        public void DeregisterScanCallback(EventHandler<LOGIClinkAPINet.ll_scan_result> oHandler)
        {
            oWrapper.ScanCBEvent -= oHandler;
        }

        public void RegisterLINJumboFrameCallback(EventHandler<LOGIClinkAPINet.LINJumboComplete> oHandler)
        {
            oWrapper.LINJumboCompleteCBEvent += oHandler;
        }
        public void DeregisterLINJumboFrameCallback(EventHandler<LOGIClinkAPINet.LINJumboComplete> oHandler)
        {
            oWrapper.LINJumboCompleteCBEvent -= oHandler;
        }
        public void RegisterLINResponseCBEvent(EventHandler<LOGIClinkAPINet.LINResponse> oHandler)
        {
            oWrapper.LINResponseCBEvent += oHandler;
        }
        public void DeregisterLINResponseCBEvent(EventHandler<LOGIClinkAPINet.LINResponse> oHandler)
        {
            oWrapper.LINResponseCBEvent -= oHandler;
        }
        public void RegisterLINCrcMissmatchCBEvent(EventHandler<byte> oHandler)
        {
            oWrapper.LINCrcMissmatchCBEvent += oHandler;
        }
        public void DeregisterLINCrcMissmatchCBEvent(EventHandler<byte> oHandler)
        {
            oWrapper.LINCrcMissmatchCBEvent -= oHandler;
        }
        public void RegisterLINWakeUpCompleteCBEvent(EventHandler<LOGIClinkAPINet.LINWakeUp> oHandler)
        {
            oWrapper.LINWakeUpCompleteCBEvent += oHandler;
        }
        public void DeregisterLINWakeUpCompleteCBEvent(EventHandler<LOGIClinkAPINet.LINWakeUp> Handler)
        {
            oWrapper.LINWakeUpCompleteCBEvent -= Handler;
        }

        public void RegisterFwUpdateProgressCbEvent(EventHandler<LOGIClinkAPINet.fwUpdateProgress> oHandler)
        {
            oWrapper.FwUpdateProgressCbEvent += oHandler;
        }
        public void DeregisterFwUpdateProgressCbEvent(EventHandler<LOGIClinkAPINet.fwUpdateProgress> oHandler)
        {
            oWrapper.FwUpdateProgressCbEvent -= oHandler;
        }

        /// <summary>
        /// The height and displayed-error events are only subscribed here; the callbacks that feed
        /// them are installed by SetOnHandSetCallbacks, not by the constructor.
        /// </summary>
        public void RegisterHeightUpdate(EventHandler<ushort> oHandler)
        {
            oWrapper.HeightCBEvent += oHandler;
        }
        public void DeregisterHeightUpdate(EventHandler<ushort> oHandler)
        {
            oWrapper.HeightCBEvent -= oHandler;
        }
        public void RegisterErrorUpdate(EventHandler<LOGIClinkAPINet.ll_error_t> oHandler)
        {
            oWrapper.DisplayedErrorCBEvent += oHandler;
        }
        public void DeregisterErrorUpdate(EventHandler<LOGIClinkAPINet.ll_error_t> oHandler)
        {
            oWrapper.DisplayedErrorCBEvent -= oHandler;
        }

        #endregion

        #region API Methods
        /// <summary>
        /// Each out value is zeroed before the null check, so callers get a defined value even when
        /// LL_STATUS_NONE is returned.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t GetApiVersion(out uint version)
        {
            version = 0;
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.GetApiVersion(ref version);
        }
        public LOGIClinkAPINet.ll_status_t GetFwVersion(LOGIClinkAPINet.ll_device_t enDevice, out uint iMajor, out uint iMinor, out uint iPatch, out uint iInternalVersion, out byte localChanges)
        {
            iMajor = 0;
            iMinor = 0;
            iPatch = 0;
            iInternalVersion = 0;
            localChanges = 0;

            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.GetFwVersion(enDevice, out iMajor, out iMinor, out iPatch, out iInternalVersion, out localChanges);
        }

        public LOGIClinkAPINet.ll_status_t GetUptime(out uint uUptime)
        {
            uUptime = 0;
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.GetUptime(ref uUptime);
        }

        /// <summary>
        /// With no wrapper, an empty string is returned instead of a description.
        /// </summary>
        public string GetErrorDescription(LOGIClinkAPINet.ll_status_t statuscode)
        {
            return oWrapper == null ? "" : oWrapper.GetErrorDescription(statuscode);
        }

        /// <summary>
        /// This and the other Ex forwarders pass true as the wrapper's leading argument; callers of
        /// this class cannot choose that value.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t LoadParametersFromLLEx()
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.LoadParametersFromLLEx(true);
        }
        public LOGIClinkAPINet.ll_status_t InvalidateParameterContainingField(uint uParameterID, LOGIClinkAPINet.ll_parameter_access_level_t ll_Access)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.InvalidateParameterContainingField(uParameterID, ll_Access);
        }
        public LOGIClinkAPINet.ll_status_t InvalidateParameterContainingFieldEx(uint uParameterID, LOGIClinkAPINet.ll_parameter_access_level_t ll_Access)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.InvalidateParameterContainingFieldEx(true, uParameterID, ll_Access);
        }
        public LOGIClinkAPINet.ll_status_t InvalidateParametersOnLayer( LOGIClinkAPINet.ll_parameter_access_level_t ll_Access)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.InvalidateParametersOnLayer(true, ll_Access);
        }

        /// <summary>
        /// When there is no wrapper, aReadData becomes an empty array rather than null, so callers
        /// can read its Length without a null check.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t GetField(uint uParameterID, LOGIClinkAPINet.ll_parameter_access_level_t ll_Access, out byte[] aReadData)
        {
            if ( this.oWrapper == null)
            {
                aReadData = new byte[0];
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }
           return this.oWrapper.GetField(uParameterID, ll_Access, out aReadData);
        }
        public LOGIClinkAPINet.ll_status_t GetFieldEx(uint uParameterID, LOGIClinkAPINet.ll_parameter_access_level_t ll_Access, out byte[] aReadData)
        {
            if (this.oWrapper == null)
            {
                aReadData = new byte[0];
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }
            return this.oWrapper.GetFieldEx(true, uParameterID, ll_Access, out aReadData);
        }
        /// <summary>
        /// aWriteData is passed on unchanged; any length or content check is left to the wrapper.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t SetField(uint uParameterID, LOGIClinkAPINet.ll_parameter_access_level_t ll_Access, byte[] aWriteData)
        {
            return this.oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.SetField(uParameterID, ll_Access, aWriteData);
        }
        public LOGIClinkAPINet.ll_status_t SetFieldEx(uint uParameterID, LOGIClinkAPINet.ll_parameter_access_level_t ll_Access, byte[] aWriteData)
        {
            return this.oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.SetFieldEx(true, uParameterID, ll_Access, aWriteData);
        }

        public LOGIClinkAPINet.ll_status_t StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t ll_Access)
        {
            return this.oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.StoreParametersToLLEx(true, ll_Access);
        }

        /// <summary>
        /// Returns result as JSON.
        /// </summary>
        /// <param name="sJSON"></param>
        /// <returns></returns>
        public LOGIClinkAPINet.ll_status_t GetParametersStructureJSON(out string sJSON)
        {
            // The out string starts empty, so a missing wrapper yields "" alongside
            // LL_STATUS_NONE.
            sJSON = "";
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.GetParametersStructureJSON(out sJSON);
        }
        public LOGIClinkAPINet.ll_status_t LINSwitchMode(LOGIClinkAPINet.ll_lin_mode ll_mode, uint uBaudRate)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.LINSwitchMode(ll_mode, uBaudRate);
        }
        public LOGIClinkAPINet.ll_status_t LINSendJumboPacket(byte bAddress, byte[] aSendBuffer)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.LINSendJumboPacket(bAddress, aSendBuffer);
        }
        /// <summary>
        /// A send is registered as a LIN response in the LL_LIN_DIR_SEND direction, with
        /// bPersistent turned into 1 or 0 by LINAddResponseToPacket.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t LINSendPacket(byte bAddress, byte[] aSendBuffer, bool bPersistent = false)
        {
            if (this.oWrapper == null)
            {
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }
            return this.LINAddResponseToPacket(bAddress, LOGIClinkAPINet.ll_lin_msg_direction.LL_LIN_DIR_SEND, aSendBuffer, bPersistent);
        }

        public LOGIClinkAPINet.ll_status_t LINReceivePacket(byte bAddress, bool bPersistent = false)
        {
            // A receive still needs a buffer for LINAddResponseToPacket, so a single zero byte is
            // passed in the LL_LIN_DIR_RECV direction.
            byte[] aSendBuffer = new byte[]{ 0};
            if (this.oWrapper == null)
            {
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }
            return this.LINAddResponseToPacket(bAddress, LOGIClinkAPINet.ll_lin_msg_direction.LL_LIN_DIR_RECV, aSendBuffer, bPersistent);
        }

        public LOGIClinkAPINet.ll_status_t LINRemoveResponseToPacket(byte bAddress)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.LINRemoveResponseToPacket(bAddress);
        }
        public LOGIClinkAPINet.ll_status_t LINSendWakeUpPulse(byte bDuration)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.LINSendWakeUpPulse(bDuration);
        }

        public LOGIClinkAPINet.ll_status_t RegisterEvent(LOGIClinkAPINet.ll_event_t ll_Event, byte bSubscribe)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.RegisterEvent(ll_Event, bSubscribe);
        }

        /// <summary>
        /// Convenience overload that casts the enum to byte and uses the byte overload, so both
        /// share the same null check.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t RegisterEvent(LOGIClinkAPINet.ll_event_t ll_Event, LOGIClinkAPINet.ll_event_notify_value eSubscribe)
        {
            return RegisterEvent(ll_Event, (byte)eSubscribe);
        }

        public LOGIClinkAPINet.ll_status_t GetLLSerialNumber(out ulong uSerial, out ushort uHwRev, out LOGIClinkAPINet.ll_version_t enVersion)
        {
            uSerial = 0;
            uHwRev = 0;
            // default gives the first-declared-zero value of ll_version_t, so enVersion is defined
            // even when no wrapper exists.
            enVersion = default;
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.GetLLSerialNumber(out uSerial, out uHwRev, out enVersion);
        }

        public LOGIClinkAPINet.ll_status_t ResetDevice(LOGIClinkAPINet.ll_intf ll_Interface)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.ResetDevice(ll_Interface);
        }
        public LOGIClinkAPINet.ll_status_t Scan()
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.Scan();
        }

        public LOGIClinkAPINet.ll_status_t Connect(LOGIClinkAPINet.ll_intf ll_Interface, byte[] aAddress)
        {
            // The lock is waited on without a time limit, so the body always runs under it;
            // lockTaken decides whether the finally block releases it, so Monitor.Exit
            // is never called on a lock this thread does not hold.
            bool lockTaken = Monitor.TryEnter( padLock0, Timeout.Infinite);
          
            ShowAndLogDebugMessage("Connect()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.INFORMATION);
            try
            {

                if (oWrapper == null)
                {
                    // means LL_API DLL not found  
                    return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
                }
                // The count is raised before the wrapper call and lowered again on any status
                // other than LL_STATUS_OK. For example, with two users already connected, a failed
                // third Connect leaves refcount at 2.
                refcount++;
                var iStatus = this.oWrapper.Connect(ll_Interface, aAddress);

                if (iStatus != LOGIClinkAPINet.ll_status_t.LL_STATUS_OK)
                {
                    refcount--;
                }
                return iStatus;
            }
            finally
            {
                if (lockTaken)                {
                    Monitor.Exit(padLock0);
                }
            }
        }

        public LOGIClinkAPINet.ll_status_t Connect_Encrypted(LOGIClinkAPINet.ll_intf ll_Interface, byte[] aAddress, byte[] oConnectEncr)
        {
            // Same unbounded wait as Connect; the body runs only under the lock.
            bool lockTaken = Monitor.TryEnter(padLock0, Timeout.Infinite);

            ShowAndLogDebugMessage("Connect_Encrypted()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.INFORMATION);
            try
            {
                if (oWrapper == null)
                {
                    // means LL_API DLL not found  
                    return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
                }
                refcount++;
                var iStatus = this.oWrapper.Connect_Encrypted(ll_Interface, aAddress, oConnectEncr);

                if (iStatus != LOGIClinkAPINet.ll_status_t.LL_STATUS_OK)
                {
                    refcount--;
                }
                return iStatus;
            }
            finally
            {
                if (lockTaken)                {
                    Monitor.Exit(padLock0);
                }
            }
        }

        public LOGIClinkAPINet.ll_status_t Disconnect()
        {
            // Same unbounded wait as Connect; the count is changed only under the lock.
            bool lockTaken = Monitor.TryEnter(padLock0, Timeout.Infinite);

            ShowAndLogDebugMessage("Disconnect()", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.INFORMATION);
            try
            {
                if (oWrapper == null)
                {
                    // means LL_API DLL not found  
                    return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
                }
                // The count goes down on every call. Only when it reaches zero or below, including
                // an extra Disconnect after the last one, is the wrapper really disconnected;
                // otherwise OK is returned without touching the device.
                refcount--;
                if (refcount <= 0)
                {
                    var iStatus = this.oWrapper.Disconnect();


                    ShowAndLogDebugMessage("DISCONNECT LL API - CALL GC", GarroVik.Communication.Base.DataTypes.Debug.EDebugLevel.VERBOSE);
                    // After the real disconnect, a full collection is forced and the thread waits
                    // 500 ms while still holding padLock0, so a Connect on another thread waits at
                    // least that long.
                    GC.Collect();
                    Thread.Sleep(500);

                    return iStatus;
                }
                else
                {
                    return LOGIClinkAPINet.ll_status_t.LL_STATUS_OK;
                }
            }
            finally
            {
                if (lockTaken)
                {
                    Monitor.Exit(padLock0);
                }
            }
        }

        public LOGIClinkAPINet.ll_status_t UpdateFirmware(string sFilePath)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.UpdateFirmware(sFilePath);
        }

        public LOGIClinkAPINet.ll_status_t GetFWFileInfo(string sFlashFilePath, out LOGIClinkAPINet.ll_fw_file_info_t fileInfo)
        {
            // fileInfo starts as a default-constructed struct, so its fields are defined when no
            // wrapper is present.
            fileInfo = new LOGIClinkAPINet.ll_fw_file_info_t();
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.GetFwFileInfo(sFlashFilePath, out fileInfo);
        }

        public LOGIClinkAPINet.ll_status_t GetProductionSerial( out byte[] productionSerialData)
        {
            // productionSerialData starts as an empty array, not null, for the LL_STATUS_NONE
            // path.
            productionSerialData = new byte[0];
            return this.oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.GetProductionSerial(out productionSerialData);
        }

        public LOGIClinkAPINet.ll_status_t Identify()
        {
            if (this.oWrapper == null)
            {
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }

            LOGIClinkAPINet.ll_status_t iRet;
            try
            {
                // The LEDs are bound to this connection before blinking; if binding fails, its
                // status is returned at once, but the finally block still unbinds.
                iRet = oWrapper.LedBindToMe(true);
                if (iRet != LOGIClinkAPINet.ll_status_t.LL_STATUS_OK)
                {
                    return iRet;
                }

                // Three on/off cycles of 750 ms each, so a run with no errors blocks the calling
                // thread for about 3 × 1500 = 4500 ms. Any LED failure ends the loop early and
                // returns that status.
                for (int i = 0; i < 3; i++)
                {
                    iRet = oWrapper.LedOn(LOGIClinkAPINet.ll_led_t.LL_LED_CAN, 1);
                    if (iRet != LOGIClinkAPINet.ll_status_t.LL_STATUS_OK)
                    {
                        return iRet;
                    }
                    Thread.Sleep(750);
                    iRet = oWrapper.LedOff(LOGIClinkAPINet.ll_led_t.LL_LED_CAN, 1);
                    if (iRet != LOGIClinkAPINet.ll_status_t.LL_STATUS_OK)
                    {
                        return iRet;
                    }
                    Thread.Sleep(750);
                }
            }
            finally
            {
                // Runs on every exit from the try block, whether by success, an early return or an
                // exception, so the LEDs are always released. The status of this call is not
                // checked.
                oWrapper.LedBindToMe(false);
            }
            return iRet;
        }

        // 2016-01-12: full LIN-support begins here...
        public LOGIClinkAPINet.ll_status_t LINEnterDirectMode(uint uBaudRate, LOGIClinkAPINet.uart_parity ll_Parity)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.LINEnterDirectMode(uBaudRate, ll_Parity);
        }

        public LOGIClinkAPINet.ll_status_t LINExitDirectMode()
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.LINExitDirectMode();
        }

        public LOGIClinkAPINet.ll_status_t LINWriteDirect(byte[] aSendBuffer)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : oWrapper.LINWriteDirect(aSendBuffer);
        }

        public LOGIClinkAPINet.ll_status_t LINReadDirect(out byte[] aReadBuffer, byte iCount, ushort uTimeout)
        {
            // The buffer is sized to iCount before the null check, so with no wrapper the caller
            // gets iCount zero bytes; otherwise the wrapper's out array replaces it.
            aReadBuffer = new byte[iCount];
            if (this.oWrapper == null)
            {
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }
            return this.oWrapper.LINReadDirect(out aReadBuffer, iCount, uTimeout);
        }

        public LOGIClinkAPINet.ll_status_t TransferData(byte[] aWriteBuffer, out byte[] aReadBuffer, byte ReadCount, ushort uTimeout)
        {
            // With ReadCount 0, aReadBuffer is an empty array and the read step is skipped.
            aReadBuffer = new byte[ReadCount];
            if (this.oWrapper == null)
            {
                return LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE;
            }

            // Write then read in one call: the read runs only if the write returned LL_STATUS_OK
            // and a non-zero count was asked for. A failed write leaves aReadBuffer as ReadCount
            // zero bytes and returns the write status.
            var iStatus = oWrapper.LINWriteDirect(aWriteBuffer);
            if ((iStatus == LOGIClinkAPINet.ll_status_t.LL_STATUS_OK) && ReadCount != 0)
            {
                iStatus = oWrapper.LINReadDirect(out aReadBuffer, ReadCount, uTimeout);
            }
            return iStatus;
        }

        /// <summary>
        /// Installs the height and displayed-error callbacks that feed HeightCBEvent and
        /// DisplayedErrorCBEvent. Unlike the constructor's six callbacks, these are installed only
        /// when a caller asks.
        /// </summary>
        public void SetOnHandSetCallbacks()
        {
            oWrapper.setOnHeightCallback();
            oWrapper.setOnDisplayedErrorCallback();
        }
        #endregion LIN-support ends here...

        #region DT Handset Control

        public LOGIClinkAPINet.ll_status_t DriveUp()
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.DriveUp();
        }
        public LOGIClinkAPINet.ll_status_t DriveDown()
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.DriveDown();
        }
        /// <summary>
        /// Forwards the requested height to the wrapper's DriveToPos; the value is passed through
        /// with no range check here.
        /// </summary>
        public LOGIClinkAPINet.ll_status_t MoveToX(UInt16 uHeight)
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.DriveToPos(uHeight);
        }

        public LOGIClinkAPINet.ll_status_t SendS0()
        {
            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.SendS0();
        }
        public LOGIClinkAPINet.ll_status_t GetHeight(out UInt16 sHeight, out UInt32 sTime)
        {
            // Both outputs are zeroed first, so a missing wrapper yields height 0 and time 0 with
            // LL_STATUS_NONE.
            sHeight = 0;
            sTime = 0;

            return oWrapper == null ? LOGIClinkAPINet.ll_status_t.LL_STATUS_NONE : this.oWrapper.GetHeight(out sHeight, out sTime);
        }

        #endregion DT Handset Control
        #endregion API Methods

        #region Private methods

        /// <summary>
        /// Shared by LINSendPacket and LINReceivePacket, which perform the null check before
        /// calling; the bool persistence flag becomes the byte 1 or 0 the wrapper expects.
        /// </summary>
        private LOGIClinkAPINet.ll_status_t LINAddResponseToPacket(
            byte bAddress,
            LOGIClinkAPINet.ll_lin_msg_direction ll_Direction,
            byte[] aSendBuffer,
            bool bPersistent)
        {
            return oWrapper.LINAddResponseToPacket(bAddress, ll_Direction, aSendBuffer, (byte)(bPersistent ? 1 : 0));
        }

        #endregion Private methods
    }
}
