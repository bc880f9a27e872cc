' Describes device replies and keeps the most recent one on the control box. ErrorPacketInfo can
' be read by anyone but set only by ControlBox and its subclasses. SErrorPacket bundles the device
' class, packet type, an error code of any enum type, an optional description or error-code bytes,
' raw bytes and a creation timestamp. Its constructors differ only in whether the error detail is
' bytes or text and whether raw bytes are supplied.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Lipowsky.Logic.Communication


Namespace GarroVik.Communication

Partial Public Class ControlBox

    ''' <summary>
    ''' Holds a default SErrorPacket until a subclass assigns one through the protected setter.
    ''' </summary>
    Private oErrorPacketInfo As ControlBox.SErrorPacket

    Public Property ErrorPacketInfo() As ControlBox.SErrorPacket
        Get
            Return oErrorPacketInfo
        End Get
        Protected Set(ByVal Value As ControlBox.SErrorPacket)
            oErrorPacketInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Error Package Type (Success, Error, Invalid, Data)
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Enum EnumPacketType
        ''' <summary>
        ''' As the first member it has value 0, so a default SErrorPacket reports UNKNOWN.
        ''' </summary>
        UNKNOWN
        INVALID_PACKET
        SUCCESS_MESSAGE
        ERROR_MESSAGE
        DATA_PACKET
    End Enum

    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Structure SErrorPacket

        ''' <summary>
        ''' Gives the ErrorCode getter a non-null enum to return when no code was stored, so
        ''' ErrorCode.ToString yields "EMPTY" instead of failing.
        ''' </summary>
        Enum EDummy As Byte
            EMPTY = 0
        End Enum

        ''' <summary>
        ''' Class Level attribute EnumDeviceClass
        ''' </summary>
        Public DeviceClass As EnumDeviceClass
        Public PacketType As EnumPacketType
        Private ErrorCodeInternal As [Enum]
        Public Property ErrorCode As [Enum]
            Get
                If ErrorCodeInternal Is Nothing Then
                    Return EDummy.EMPTY
                End If
                Return ErrorCodeInternal
            End Get
            Set(value As [Enum])
                ErrorCodeInternal = value
            End Set
        End Property

        Public ReadOnly Property IsErrorPacket As Boolean
            Get
                ' Only ERROR_MESSAGE counts; INVALID_PACKET and UNKNOWN do not.
                Return PacketType = EnumPacketType.ERROR_MESSAGE
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' A default packet has RawDataPacket Nothing; it is shown as empty data, so the
            ' packet type and error code still appear in the text.
            Try
                ' Example: PacketType ERROR_MESSAGE, no code, raw bytes {1, 2} gives "ErrorPacket:
                ' ERROR_MESSAGE: EMPTY Data: 01-02".
                Return "ErrorPacket: " & PacketType.ToString & ": " & ErrorCode.ToString & " Data: " & BitConverter.ToString(If(RawDataPacket, New Byte() {}))

            Catch ex As Exception
                ' Any failure while formatting produces an empty string rather than an exception.
                Return ""
            End Try
        End Function

        Public ErrorDescription As String
        Public ErrorCodeDataPacket() As Byte
        Public RawDataPacket() As Byte
        ''' <summary>
        ''' Set from Date.Now in local time and current-culture format at construction; a default
        ''' structure leaves it Nothing.
        ''' </summary>
        Public DateTimeString As String

        ''' <summary>
        ''' ErrorCodeDataPacket is stored as passed, so it may be Nothing; the raw data becomes an
        ''' empty array.
        ''' </summary>
        Sub New(DeviceClass As EnumDeviceClass, PacketType As EnumPacketType, ErrorCode As [Enum], ErrorCodeDataPacket() As Byte)
            Me.DeviceClass = DeviceClass
            Me.PacketType = PacketType
            Me.ErrorCode = ErrorCode
            Me.ErrorDescription = ""
            Me.ErrorCodeDataPacket = ErrorCodeDataPacket
            Me.RawDataPacket = New Byte() {}
            Me.DateTimeString = Date.Now.ToString()
        End Sub

        ''' <summary>
        ''' Both arrays are kept exactly as passed, including Nothing.
        ''' </summary>
        Sub New(DeviceClass As EnumDeviceClass, PacketType As EnumPacketType, ErrorCode As [Enum], ErrorCodeDataPacket() As Byte, ByVal RawDataPacket() As Byte)
            Me.DeviceClass = DeviceClass
            Me.PacketType = PacketType
            Me.ErrorCode = ErrorCode
            Me.ErrorDescription = ""
            Me.ErrorCodeDataPacket = ErrorCodeDataPacket
            Me.RawDataPacket = RawDataPacket
            Me.DateTimeString = Date.Now.ToString()
        End Sub

        ''' <summary>
        ''' With a text description, both byte arrays are set to empty arrays.
        ''' </summary>
        Sub New(DeviceClass As EnumDeviceClass, PacketType As EnumPacketType, ErrorCode As [Enum], ErrorDescription As String)
            Me.DeviceClass = DeviceClass
            Me.PacketType = PacketType
            Me.ErrorCode = ErrorCode
            Me.ErrorDescription = ErrorDescription
            Me.ErrorCodeDataPacket = New Byte() {}
            Me.RawDataPacket = New Byte() {}
            Me.DateTimeString = Date.Now.ToString()
        End Sub

        Sub New(DeviceClass As EnumDeviceClass, PacketType As EnumPacketType, ErrorCode As [Enum], ErrorDescription As String, ByVal RawDataPacket() As Byte)
            Me.DeviceClass = DeviceClass
            Me.PacketType = PacketType
            Me.ErrorCode = ErrorCode
            Me.ErrorDescription = ErrorDescription
            Me.ErrorCodeDataPacket = New Byte() {}
            Me.RawDataPacket = RawDataPacket
            Me.DateTimeString = Date.Now.ToString()
        End Sub

    End Structure

End Class

End Namespace
