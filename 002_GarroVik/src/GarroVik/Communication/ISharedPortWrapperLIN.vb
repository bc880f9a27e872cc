Namespace GarroVik.Communication
''' <summary>
''' Extends the port contract with LIN/UART layer control. Operations with an outcome report it as
''' an SCommunicationError.
''' </summary>
Public Interface ISharedPortWrapperLIN
    Inherits IPortWrapper

    ''' <summary>
    ''' None is 0, so an unconfigured layer type reads as None rather than UART.
    ''' </summary>
    Enum enumLINType
        None
        UART
        LIN_Master
        LIN_Slave
    End Enum

    ''' <summary>
    ''' Standard is 0, so an unset mode setting reads as Standard.
    ''' </summary>
    Enum enumModeSetting
        Standard
        ProductionMode
    End Enum

    Property ActiveLayerType As enumLINType

    Property AutoDisconnectBusSystem As Integer

    Property ModeSwitchSetting As enumModeSetting

    ''' <summary>
    ''' Read-only: only the implementation can set or clear the collision flag.
    ''' </summary>
    ReadOnly Property BusCollisionDetected As Boolean

    ReadOnly Property MaxAvailableBaudRate As Integer

    ''' <summary>
    '''  Property SendPackageDuration set the time waiting between single parts of the communication package during sending them.
    '''  E.g. master header, slave data, checksum are waiting this duration time, to make a robust transfer to the slave. 
    '''  Possible range is from 0 to 127 inclusiv.
    ''' </summary>
    Property SendPackageDuration() As Integer

    Function StartLINCommunication() As SCommunicationError

    ''' <summary>
    '''  Set the communication timeout for LIN communication in seconds. The value has to be within range 0..255 seconds.
    ''' </summary>
    Function SetCommunicationTimeout(iSeconds As Integer) As SCommunicationError

    ''' <summary>
    '''  Enters the service mode request, to start the configuration and initialization phase of device.
    ''' </summary>
    Function EnterServiceMode() As SCommunicationError

    Sub ClearBuffers()

    ''' <summary>
    ''' Resets the wakeup time after receiving of data on shared UART LIN Line
    ''' </summary>
    Sub ResetWakeUpTime()

    ''' <summary>
    '''  Configures/Activates one of the various LIN layer operation modes.
    ''' </summary>
    Function SwitchMode(ByVal oSerial As IPortWrapper, ByVal enNewLayerType As enumLINType) As SCommunicationError


    ''' <summary>
    '''  Resets the baudrate of the active LIN/UART Layer to the standard LIN baudrate (9600 baud by now). 
    ''' </summary>
    ''' <returns></returns>
    Function ResetBaudRate() As SCommunicationError

    Sub ForceInstantSend()

    ''' <summary>
    ''' Start and stop form a pair. The packages added below are served only while slave
    ''' communication runs, and SlaveReceivePackage is raised only in that time.
    ''' </summary>
    Function StartLINSlaveCommunication() As SCommunicationError

    Function StopLINSlaveCommunication() As SCommunicationError


    ''' <summary>
    '''  This event is raised if the LIN Slave has received the Master Header with an active Slave PID byte.
    ''' </summary>
    Event SlaveReceivePackage As EventHandler(Of Communication.LINEventArgs)

    ''' <summary>
    ''' Removal takes only the PID, so the PID is the key a registered package is found by. Adding a
    ''' second package under the same PID needs a decision on replace versus reject.
    ''' </summary>
    Function AddSendPackageToDevice(ByVal aPID As Byte, ByVal aData() As Byte) As SCommunicationError

    Function RemoveSendPackageToDevice(ByVal aPID As Byte) As SCommunicationError

    ''' <summary>
    '''   Configures the filter for the received bytes address value. Depending on this value, the received package is handled or not and the event or not.
    ''' </summary>
    ''' <returns></returns>
    Function SetFilter(ByVal aReceiveAdress As Byte) As SCommunicationError


    ''' <summary>
    '''   Configure the filter for the received bytes address value. Depending on this value, the received package is handled or not and the event or not.
    ''' </summary>
    ''' <returns></returns>
    Function ClearFilter(ByVal aReceiveAdress As Byte) As SCommunicationError

    ''' <summary>
    '''   Sends a wakeup pulse for the slave by holding the logic 0 level for a defined time
    ''' </summary>
    ''' <returns></returns>
    Function WakeUpMaster() As SCommunicationError

End Interface
End Namespace
