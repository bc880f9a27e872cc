/*
 * Extends IPortWrapper with LIN bus control: layer type, timeouts, mode switching, baud-rate reset
 * and buffer clearing. For slave operation it adds start and stop calls, per-PID send packages,
 * receive-address filters and a SlaveReceivePackage event. Most operations return an
 * SCommunicationError, so the caller has to check each outcome.
 */
using System;
using System.ComponentModel;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.DataTypes;

namespace GarroVik.Communication.Wrapper.LIN
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface ISharedPortWrapperLIN : IPortWrapper
    {
        ELINType ActiveLayerType
        {
            get;
            set;
        }

        int AutoDisconnectBusSystem
        {
            get;
            set;
        }

        EModeSetting ModeSwitchSetting
        {
            get;
            set;
        }

        bool BusCollisionDetected
        {
            get;
        }

        /// <summary>
        /// This property is read-only, unlike the settable BaudRate inherited from IPortWrapper.
        /// </summary>
        int MaxAvailableBaudRate
        {
            get;
        }
       
        SCommunicationError StartLINCommunication();
        SCommunicationError SetCommunicationTimeout(int iSeconds);
        SCommunicationError EnterServiceMode();
        void ClearBuffers();
        void ResetWakeUpTime();
        SCommunicationError SwitchMode(ELINType enNewLayerType);
        SCommunicationError ResetBaudRate();        
        void ForceInstantSend();
        int SendPackageDuration { get; set; }

        SCommunicationError StartLINSlaveCommunication();
        SCommunicationError StopLINSlaveCommunication();

        event EventHandler<LINEventArgs> SlaveReceivePackage;

        /// <summary>
        /// Send packages are keyed by PID byte, so removing one needs only the PID, not the data.
        /// </summary>
        SCommunicationError AddSendPackageToDevice(byte aPID, byte[] aData);
        SCommunicationError RemoveSendPackageToDevice(byte aPID);

        SCommunicationError SetFilter(byte aReceiveAdress);
        SCommunicationError ClearFilter(byte aReceiveAdress);
        SCommunicationError WakeUpMaster();
    }
}
