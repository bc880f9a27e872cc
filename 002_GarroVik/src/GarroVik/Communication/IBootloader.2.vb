' Declares the contract a bootloader implementation offers: access to its port wrapper, a maximum
' data size, timeout control, connect, disconnect and liveness calls, and version and device-type
' queries. Two nested structures travel with it. StructBootloaderInfo carries what a version query
' reports. SFlashDataRange describes an inclusive flash address range whose size is kept in step
' with its two ends.
Option Infer On
Option Strict On
Option Explicit On

Imports System.Management

Namespace Garrovik.Communication
''' <summary>
''' Common interface for bootloaders
''' </summary>
''' <remarks></remarks>
Public Interface IBootloader


    Enum enEndian
        UNKNOWN = -1
        BigEndian = 0
        LittleEndian = 1
    End Enum

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Delegate Sub delegateFlashToolInfoUpdate(ByVal strFlashToolInfo As String)

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Structure StructBootloaderInfo

        Public BootloaderType As EnumBootloader
        Public MultiDeviceSupport As Boolean
        Public SWVersion As Version
        Public MCUModel As [Enum]
        Public SpecificBootloaderInfo As Object

        Public Sub New(ByVal bInit As Boolean)
            If bInit Then
                Me.BootloaderType = EnumBootloader.None
                Me.SWVersion = New Version(0, 0, 0, 0)
                Me.MCUModel = UnknownLDBootloader.enMCU_Model.MCU_MODEL_UNKNOWN
                Me.SpecificBootloaderInfo = New Object()
                Me.MultiDeviceSupport = False
            End If
        End Sub
    End Structure


    ReadOnly Property Port As IPortWrapper

    Property MaxDataSize() As Integer

    Function SetTimeout(ByVal intTimeout As Integer) As Boolean
    Function RestoreTimeout() As Boolean
    Property BootloaderVersionInfo() As StructBootloaderInfo

    Function InitSerialInterface() As Integer


    ''' <summary>
    ''' Both ends are inclusive, so start &amp;H1000 and end &amp;H1FFF give a Size of &amp;H1000
    ''' (4096).
    ''' </summary>
    Structure SFlashDataRange

        Sub New(ByVal iStartAddress As Integer, ByVal iEndAddress As Integer)
            intStartAddress = iStartAddress
            intEndAddress = iEndAddress
            intSize = intEndAddress - intStartAddress + 1
        End Sub

        ''' <summary>
        ''' Chosen only when the second argument is a UInt32; an Integer argument picks the
        ''' end-address overload above. Start &amp;H1000 with size 256 gives end &amp;H10FF.
        ''' </summary>
        Sub New(ByVal iStartAddress As Integer, ByVal iSize As UInt32)
            intStartAddress = iStartAddress
            intSize = CInt(iSize)
            intEndAddress = intStartAddress + intSize - 1
        End Sub

        Private intStartAddress As Integer
        Public Property StartAddress As Integer
            Get
                Return intStartAddress
            End Get
            Set(value As Integer)
                ' Moving either end keeps the other end fixed and recomputes Size, so Size never
                ' goes stale; Size has no setter of its own.
                intStartAddress = value
                intSize = intEndAddress - intStartAddress + 1
            End Set
        End Property

        Private intEndAddress As Integer
        Public Property EndAddress As Integer
            Get
                Return intEndAddress
            End Get
            Set(value As Integer)
                intEndAddress = value
                intSize = intEndAddress - intStartAddress + 1
            End Set
        End Property

        Private intSize As Integer
        Public ReadOnly Property Size As Integer
            Get
                Return intSize
            End Get
        End Property


    End Structure

    Function Connect() As Integer
    Function Disconnect() As Integer
    Function IsAlive() As Boolean

    ''' <summary>
    ''' Results come back through the ByRef arguments, so callers pass variables; an expression only
    ''' receives a temporary copy, and the result is lost.
    ''' </summary>
    Function GetVersion(ByRef oBootloaderVersion As Version) As Boolean
    Function GetVersion(ByRef oBootloaderInfo As StructBootloaderInfo) As Boolean
    Function GetVersion(ByRef oBootloaderVersion As Version, ByRef oBootloaderInfo As StructBootloaderInfo) As Boolean
    Function GetDeviceType() As EnumBootloaderClass
End Interface
End Namespace
