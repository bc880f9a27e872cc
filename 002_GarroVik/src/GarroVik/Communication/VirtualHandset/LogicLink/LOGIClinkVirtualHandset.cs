using GarroVik.Communication.Wrapper.LogicLink;
using LOGIClinkAPINet;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using GarroVik.Communication.Base.DataTypes;
using System.Threading;
using de.lorrezo.BabyLIN;
using System.Net.NetworkInformation;

namespace GarroVik.Communication.VirtualHandset.LogicLink
{
    /// <summary>   Virtual handset using a LOGIC link. </summary>
    [Obsolete]
    public class LOGIClinkVirtualHandset
    {
        ///PortName used for enumeration of LOGIC links Ports
        public const string C_PORTNAME_PREFIX = "LOGICLINKHS";
        
        private Dictionary<string, byte[]> dicDetectedLOGIClink;

        /// <summary>
        /// Every instance shares the library's single API object, so connections and callbacks are
        /// process-wide.
        /// </summary>
        private LOGIClinkAPI LOGIClink
        {
            get
            {
                return LOGIClinkAPI.GetInstance;
            }
        }
        private bool bConnected;
        public bool Connected
        {
            get
            {
                return bConnected;
            }
        }

        /// <summary>
        /// Byte address.
        /// </summary>
        private Byte[] Address = new byte[1];

        public LOGIClinkVirtualHandset()
        {
        }

        /// <summary>   Attempts to connect. </summary>
        /// <param name="ComPort">  USB LL -Com Port or Address e.g. USB-LL00075 or USB-LL00-B0-E1-00-02-8C
        /// .</param>
        /// <returns>   the result state. </returns>
        public SCommunicationError Connect(string ComPort)
        {
            ll_status_t iStatus = ll_status_t.LLSuccess;
            Byte[] btAdress;
            // A ':' or '-' marks an explicit adapter address. The text after the six-character
            // "USB-LL" prefix is read as hex bytes; "USB-LL00-B0-E1-00-02-8C" gives the six bytes
            // 00 B0 E1 00 02 8C.
            if (ComPort.Contains(":") || ComPort.Contains("-"))
            {
                // The first six characters are removed whatever they are, and a leading separator
                // yields an empty part that Convert.ToByte rejects with an exception.
                string[] sAdr = ComPort.Remove(0, "USB-LL".Length).Split(new char[] { ':', '-' });
                btAdress = new Byte[sAdr.Length];
                for (int i = 0; i < sAdr.Length; i++)
                {
                    btAdress[i] = Convert.ToByte(sAdr[i], 16);
                }
            }
            else
            {
                //LOGIC link Seriall PortName
                //detect availabe link
                dicDetectedLOGIClink = new Dictionary<string, byte[]>();
                // Without a separator, the adapters are enumerated and the name is looked up among
                // the generated "LOGICLINKHS<n>" names.
                iStatus = LOGIClink.ResetDevice(ll_intf.INTF_USB);
                Thread.Sleep(10);
                LOGIClink.RegisterScanCallback(Ll_ScanCBEvent);
                // Results are taken only from callbacks that arrive before the handler is
                // deregistered 10 ms later; later results are lost.
                iStatus = LOGIClink.Scan();
                Thread.Sleep(10);
                LOGIClink.DeregisterScanCallback(Ll_ScanCBEvent);
                if (dicDetectedLOGIClink.Keys.Count != 0)
                {
                    // An empty name is rejected even when adapters are found, so scan mode always
                    // needs a generated name.
                    if (ComPort.Length == 0 || !dicDetectedLOGIClink.ContainsKey(ComPort))
                    {
                        return new SCommunicationError(ECommunicationError.LOGIClINK_PORT_NOT_FOUND);
                    }
                    //assign desired Link
                    btAdress = dicDetectedLOGIClink[ComPort];
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.LOGIClINK_NO_DEVICE_FOUND);
                }
            }
            //connect to link and init object
            if (btAdress.Length != 0)
            {
                // The callbacks are set even when the connect call fails; the object counts as
                // connected only when the connect succeeded.
                iStatus = LOGIClink.Connect(ll_intf.INTF_USB, btAdress);
                LOGIClink.SetOnHandSetCallbacks();
                bConnected = iStatus == ll_status_t.LLSuccess;
                if (iStatus != ll_status_t.LLSuccess)
                {
                    return new SCommunicationError(ECommunicationError.LOGIClINK_CONNECT_ERROR, new SCommunicationError.SErrorSpecifier<ll_status_t>(iStatus));
                }
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            // This point is reached only with an empty address, e.g. an explicit address string
            // with nothing after the prefix.
            return new SCommunicationError(ECommunicationError.LOGIClINK_PORT_TO_LOW);

        }

        /// <summary>   Ll scan event for sensor discovery </summary>
        /// <param name="sender">   Source of the event. </param>
        /// <param name="e">        Scan result event information. </param>
        private void Ll_ScanCBEvent(object sender, ll_scan_result e)
        {
            if (e.intf == ll_intf.INTF_USB)
            {
                // Names are numbered in callback order from 0, so "LOGICLINKHS0" is the first USB
                // adapter reported. The numbering can change between scans.
                dicDetectedLOGIClink.Add(C_PORTNAME_PREFIX + dicDetectedLOGIClink.Keys.Count.ToString(), e.ID);
            }
        }

        /// <summary>   Disconnects this object. </summary>
        /// <returns>   A result state. </returns>
        public SCommunicationError Disconnect()
        {
            LOGIClinkAPINet.ll_status_t iStatus = LOGIClinkAPINet.ll_status_t.LLSuccess;
            if (bConnected)
            {
                iStatus = LOGIClink.Disconnect();
                bConnected = false;
            }
            if (iStatus != ll_status_t.LLSuccess)
            {
                return new SCommunicationError(ECommunicationError.LOGIClINK_CONNECT_ERROR, new SCommunicationError.SErrorSpecifier<ll_status_t>(iStatus));
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>   Sends a move up command. </summary>
        /// <returns>   A result state. </returns>
        public SCommunicationError SendMoveUpCmd(int iMotorGroup = 0)
        {
            // iMotorGroup is not passed on; the drive command always goes to the library's single
            // target.
            var iStatus = LOGIClink.DriveUp();
            if (iStatus != ll_status_t.LLSuccess)
            {
                return new SCommunicationError(ECommunicationError.LOGIClINK_CONNECT_ERROR, new SCommunicationError.SErrorSpecifier<ll_status_t>(iStatus));
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>   Sends a move down command. </summary>
        /// <returns>   A result state. </returns>
        public SCommunicationError SendMoveDownCmd(int iMotorGroup = 0)
        {
            var iStatus = LOGIClink.DriveDown();
            if (iStatus != ll_status_t.LLSuccess)
            {
                return new SCommunicationError(ECommunicationError.LOGIClINK_CONNECT_ERROR, new SCommunicationError.SErrorSpecifier<ll_status_t>(iStatus));
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>   Resets the height. </summary>
        /// <returns>   A result state. </returns>
        public SCommunicationError SendS0()
        {
            var iStatus = LOGIClink.SendS0();
            if (iStatus != ll_status_t.LLSuccess)
            {
                return new SCommunicationError(ECommunicationError.LOGIClINK_CONNECT_ERROR, new SCommunicationError.SErrorSpecifier<ll_status_t>(iStatus));
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }



        public Int32 MoveToX(int iPosition)
        {
            // A negative value or one above 65535 is wrapped by the unchecked cast, and the call
            // always returns 0, whatever the library reports.
            LOGIClink.MoveToX((ushort)iPosition);
            return 0;
        }

        public Int32 GetHeight(out ushort sHeight, out uint sTime)
        {
            LOGIClink.GetHeight(out sHeight, out sTime);
            return 0;
        }


        public void RegisterHeightUpdate(EventHandler<ushort> oHandler)
        {
            LOGIClink.RegisterHeightUpdate(oHandler);
        }
        public void DeregisterHeightUpdate(EventHandler<ushort> oHandler)
        {
            LOGIClink.DeregisterHeightUpdate(oHandler);
        }
        public void RegisterErrorUpdate(EventHandler<ll_error_t> oHandler)
        {
            LOGIClink.RegisterErrorUpdate(oHandler);
        }
        public void DeregisterErrorUpdate(EventHandler<ll_error_t> oHandler)
        {
            LOGIClink.DeregisterErrorUpdate(oHandler);
        }


    }



}
