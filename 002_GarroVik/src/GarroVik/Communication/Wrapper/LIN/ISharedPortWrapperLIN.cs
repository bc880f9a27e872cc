using System;
using System.Linq;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.Communication.Wrapper.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.Wrapper.LIN
{
    /// <summary>
    /// This Interface defines the method that can be invoked on the wrapper for the port and the LIN-port dll
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public interface ISharedPortWrapperLIN : IPortWrapper
    {
        #region BabyLin Interface Description, combined the Covesa and lipowsky LinBaby interface


		//! SlaveReceivePackage ist das
        //! Ereignis, das ausgelöst wird, wenn ein Slave-Empfangsrahmen empfangen wird, der über ein Empfangsfilter verfügt.Dort wird die PID in e->Parameter.pidMask angegeben.
        //! Wenn die mit der PID(Frame ID) verbundenen Daten empfangen werden, wird der Dateneintrag aktualisiert.
        //!
        //! Um den aktualisierten Wert abzurufen, können Sie die Funktion GetValue() und GetArrayValue() verwenden.Das Ergebnis sind bytes oder short Werte, die als Direktwerte in der LIN-Mitteilungs - Datenbank angegeben werden müssen.
        //! Ausnahme: Wenn es sich um einen VariablenStrom handelt, geben GetValue() bzw.GetArrayValue() Werte wie im LIN-Beschreibungsfile angegeben zurück.* /
        event EventHandler<LINEventArgs> SlaveReceivePackage;
        #endregion

        #region Lin Interface Description


        /// <summary>
        /// Gets a value indicating the lin layer that is aktive.
        /// </summary>
        ELINType ActiveLayerType { get; set; }

        /// <summary>
        /// Gets or sets a value indicating the number of LIN Frames after which an automatic disconnect will be executed. Set to '-1' means no automatic LIN disconnect.
        /// </summary>
        int AutoDisconnectBusSystem { get; set; }

        /// <summary>
        /// Gets or sets a value indicating the communication mode of the BabyLIN.
        /// </summary>
        EModeSetting ModeSwitchSetting { get; set; }

        /// <summary>
        /// Gets a value indicating whether the last Service Mode command failed due to bus collision detected.
        /// </summary>
        bool BusCollisionDetected { get; }

        /// <summary>
        /// Gets a value indicating the maximum allowed baud rate of the communicaction layer.
        /// </summary>
        int MaxAvailableBaudRate { get; }

        /// <summary>
        /// The System waits until 6 zero bits on the LIN bus are detected (approx. 2.5 ms [9600 Baud] to 600μs [115kBaud]) and then sends a LIN synchronisation field to set all connected LIN devices in Service Mode. Used within LIN Master (interbus) communication
        /// </summary>
        SCommunicationError StartLINCommunication();

        /// <summary>
        /// Change number of second a Lin Master comunicate on a Interbus without user interaktion
        /// </summary>
        SCommunicationError SetCommunicationTimeout(int iSeconds);

        /// <summary>
        /// The System sends a LIN break and a synchronisation field to set the addressed LIN slave in Service mode. A LIN Slave must have received this command for making a valid answer to the service. Used within LIN Master (interbus) communication
        /// </summary>
        SCommunicationError EnterServiceMode();

        /// <summary>
        /// Clears all input and output buffers
        /// </summary>
        void ClearBuffers();

        /// <summary>
        /// The System sends LIN break field to wake up the addressed LIN slave in Service Mode. Used within LIN Master (interbus) communication
        /// </summary>
        void ResetWakeUpTime();

        /// <summary>
        /// My character to switch beween the lin layer (unknown, uart, LIN Master, LIN Slave).
        /// (Use BL521003 to switch LIN Slave <-> LIN Master within one second.)
        /// </summary>
        SCommunicationError SwitchMode(ELINType enNewLayerType);

        /// <summary>
        ///  Resets the description within the DLL
        /// </summary>
        SCommunicationError ResetBaudRate();

        /// <summary>
        /// Forces to send the Slave data package immediately. All other BabyLIN commands cause that the Slave data package is sent after the next identifier field. This function sends a LIN break automatically to start the response. Used within LIN Master communication.
        /// </summary>
        void ForceInstantSend();

        /// <summary>
        /// Set or get the duration of a single lin package
        /// </summary>
        int SendPackageDuration { get; set; }

        #region BabyLin
        #region ExtendedCommands

        #region ExtendedCommands: Command Chaining



        /// <summary>
        /// Connect Bus in slave mode with pid's and data id's. ATTENTION: only use function with BL321003-Driver on A3
        /// </summary>
        SCommunicationError StartLINSlaveCommunication();

        /// <summary>
        /// Disconnect Bus in slave mode. ATTENTION: only use function with BL321003-Driver on A3
        /// </summary>
        SCommunicationError StopLINSlaveCommunication();

        #endregion

        #region ExtendedCommands: Update functions
        /// <summary>
        /// Sets a send package in the LIN Slave engine and starts its sending continuously. The Data is copied into the Slave's memory. Later changes of the Data memory will not be considered. Requires LIN Slave mode.!!!
        /// </summary>
        SCommunicationError AddSendPackageToDevice(byte aPID, byte[] aData);

        /// <summary>
        /// Removes a send package from Slave engine. Requires LIN Slave mode.!!!
        /// </summary>
        SCommunicationError RemoveSendPackageToDevice(byte aPID);

        /// <summary>
        /// Sets the filter. Use the reception eternity event to get the datas.
        /// </summary>
        SCommunicationError SetFilter(byte aReceiveAdress);

        /// <summary>
        /// Removes the filter for the receive aadress
        /// </summary>
        SCommunicationError ClearFilter(byte aReceiveAdress);
        #endregion

        #region ExtendedCommands: WakeUp functions

        /// <summary>
        /// Sends a wake up package with the specified master node address
        /// </summary>
        SCommunicationError WakeUpMaster();

        #endregion

        #endregion
        #endregion

        #endregion

    }
}
