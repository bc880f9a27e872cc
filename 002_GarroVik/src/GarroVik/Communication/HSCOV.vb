' Drives an HSC-OV control unit over a serial link: it reports the unit's bootloader class, probes
' whether the unit is there and switches it into the bootloader. Version calls go to the base unit
' with the OTHER type ID. The alive check sends a fixed three-byte command and compares the reply,
' shortening the read timeout and retry counts for the probe and then putting them back.
' EnterBootloader sends the HSC-OV enter command and accepts either the HSC-OV answer or the
' generic answer, then waits about a second.
Option Strict On


Imports System.Threading
Imports Lipowsky.LIN.Devices

Namespace GarroVik.Communication

    ''' <summary>
    ''' Control of the HSC-OV box connected via serial line
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    Public Class HSCOV
        Inherits UnknownDORTERIOControlUnit

        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            ' The device class, the HSCOV enum and the "HSC-OV" identifier come from the shared
            ' fields below. Those fields are set before any instance is built.
            MyBase.New(oSerialInterfaceInstance, Communication.EnumDeviceClass.DORTERIOHandsetDevices, HSCOV.C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "HSC-OV"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.HSCOV

        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices


        ''' <summary>
        ''' Stores the supported bootloader class: LD__R8C_STM32_FM4_STM8
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>added in 1.2.6.4 for R8C bootloader support</remarks>
        Public Overrides ReadOnly Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        ''' <summary>
        ''' Stores the supported bootloader class: LD__R8C_STM32_FM4_STM8
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
            End Get
        End Property

        Public Overrides Function IsAlive() As Boolean
            Return Me.IsAlive(EControlTypeID.OTHER, False)
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Return Me.GetVersion(EControlTypeID.OTHER, SVersionInfo, False, False)
        End Function

        Friend Function GetVersionSimple() As String
            Return MyBase.GetVersionSimple(EControlTypeID.OTHER)
        End Function


        ' Check for a dedicated bootloader CMD11 handshake
        Dim CMD_SIMULATED_ISALIVE() As Byte = {&H93, &H27, &H0}
        Dim CMD_ANSWER_SIMULATED_ISALIVE() As Byte = {&H97, &HB2}
        ''' <summary>
        ''' The length is the low nibble of the reply's first byte: &amp;H97 And &amp;HF = 7. So the
        ''' read buffer holds 7 bytes and 7 are requested, while the expected reply has 2 bytes.
        ''' This initializer reads the field above, so the two declarations must stay in this order.
        ''' </summary>
        Dim CMD_ANSWER_SIMULATED_ISALIVE_LENGTH As Integer = (CMD_ANSWER_SIMULATED_ISALIVE(0) And &HF)

        ''' <summary>
        ''' Checks presence with the simulated handshake instead of a version request. Only the
        ''' OTHER type ID is accepted; any other ID returns False without touching the port. If
        ''' restoring the timeout throws, the method returns False and the short retry counts are
        ''' left in place.
        ''' </summary>
        Protected Overridable Overloads Function IsAlive(oControlyTypeID As EControlTypeID, Optional bCheck2DigitsVersion As Boolean = False) As Boolean
            ' HSCOV supports no version in 1.2.5 (no version found Error)
            ' But HSCOV 1.3 answers
            'LINPDU[SEND]: [0x14][CID=0x93(4)LEN=7][0x01][0x06][0x00][0x07][0x23][0x39][0x93]
            'LINPDU[READ]: [0x15][CID=0x93(4)LEN=7][0x01][0x07][0x21][0x42][0x37][0x39][0x93]
            ' above LIN packet works for 1.2.5

            ' but following simulated CMD11 should also work
            'LINPDU[SEND]: [0x14][CID=0x93(4)LEN=3][0x27][0x00]
            'LINPDU[READ]: [0x17][CID=0x97(4)LEN=2][0xB2][0x97]

            ' that's ruled out since the HSC-OV 1.2.5 does not support the command and simply returns no version byte


            If (oControlyTypeID <> EControlTypeID.OTHER) Then
                Return False
            End If

            Try
                ' An exception from port setup means "not alive" and is not passed on to the
                ' caller.
                InitSerialInterface()
            Catch ex As Exception
                Return False
            End Try

            ' These three values are saved so the faster probe settings can be undone after
            ' ReadSimulatedIsAlive.
            Dim iTimeoutBackup As Integer = ReadTimeout
            Dim iTransferRetriesRawPacket As Integer = TransferRetriesRawPacket
            Dim iTransferRetriesData As Integer = TransferRetriesData
            Dim bCommandSupported As Boolean = False
            Try
                ReadTimeout = 100 ' lower the ReadTimeout for better user experience 
            Catch ex As Exception
                Return False
            End Try
            ' Two raw packet tries and no data retries keep a silent device from holding up the
            ' probe for long.
            TransferRetriesRawPacket = 2       ' --> lower the number 
            TransferRetriesData = 0            '
            bCommandSupported = ReadSimulatedIsAlive()
            Try
                ReadTimeout = iTimeoutBackup ' re-establish the previous ReadTimeout
            Catch ex As Exception
                Return False
            End Try
            TransferRetriesRawPacket = iTransferRetriesRawPacket
            TransferRetriesData = iTransferRetriesData
            Return bCommandSupported
        End Function

        ''' <summary>
        ''' Returns True only when TransferData reports exactly the expected length and the leading
        ''' bytes match CMD_ANSWER_SIMULATED_ISALIVE. A transfer error, a short read or a mismatch
        ''' gives False.
        ''' </summary>
        Private Function ReadSimulatedIsAlive() As Boolean

            Dim CommunicationError As New SCommunicationError
            Dim WriteBuffer() As Byte = CMD_SIMULATED_ISALIVE
            Dim ReadBuffer(CMD_ANSWER_SIMULATED_ISALIVE_LENGTH - 1) As Byte


            ' If the internal port setup fails, the method returns False before anything is sent.
            If InitSerialInterfaceInternal().IsError Then
                Return False
            End If

            CommunicationError = TransferData(WriteBuffer, WriteBuffer.Length, ReadBuffer, CMD_ANSWER_SIMULATED_ISALIVE_LENGTH, True)

            If CommunicationError.IsError Then
                Return False
            End If

            If CommunicationError.AffectedDataBytesOrElements = CMD_ANSWER_SIMULATED_ISALIVE_LENGTH Then

                ' Only ReadBuffer(0) and ReadBuffer(1) are compared, with &H97 and &HB2; any later
                ' bytes in the 7-byte buffer are not checked.
                For n = 0 To CMD_ANSWER_SIMULATED_ISALIVE.Length - 1

                    If ReadBuffer(n) <> CMD_ANSWER_SIMULATED_ISALIVE(n) Then
                        Return False
                    End If

                Next n

                Return True
            End If

            CommunicationError = New SCommunicationError(ECommunicationError.ERROR_READ_VERSION, New SCommunicationError.SErrorSpecifier(Of Byte())(ReadBuffer))

            If CommunicationError.IsError Then
            End If

            Return False

        End Function

        ''' <summary>
        ''' Sends CMD_ENTER_BOOTLOADER_HSCOV and expects a reply of
        ''' CMD_ANSWER_ENTER_BOOTLOADER_LENGTH bytes. Success needs that reply to equal either the
        ''' HSC-OV answer or the generic enter answer.
        ''' </summary>
        Public Overrides Function EnterBootloader() As SCommunicationError

            Dim CommunicationError As New SCommunicationError
            Dim WriteBuffer(CMD_ENTER_BOOTLOADER_HSCOV_LENGTH - 1) As Byte
            Dim ReadBuffer(CMD_ANSWER_ENTER_BOOTLOADER_LENGTH - 1) As Byte
            ' WriteBuffer now refers to the command array itself, and the array made by the Dim
            ' above is dropped.
            WriteBuffer = CMD_ENTER_BOOTLOADER_HSCOV

            CommunicationError = TransferData(WriteBuffer, CMD_ENTER_BOOTLOADER_HSCOV_LENGTH, ReadBuffer, CMD_ANSWER_ENTER_BOOTLOADER_LENGTH, True)

            If Not (CommunicationError.IsError) Then
                If CommunicationError.AffectedDataBytesOrElements = CMD_ANSWER_ENTER_BOOTLOADER_LENGTH Then

                    Dim bSuccess As Boolean = True
                    For n = 0 To (CMD_ANSWER_ENTER_BOOTLOADER_LENGTH - 1)
                        If (ReadBuffer(n) <> CMD_ANSWER_ENTER_BOOTLOADER_HSCOV(n)) Then
                            bSuccess = False
                        End If
                    Next n

                    ' The generic answer is tried only when the HSC-OV answer does not match;
                    ' either one counts as success.
                    If Not (bSuccess) Then
                        bSuccess = True
                        For n = 0 To (CMD_ANSWER_ENTER_BOOTLOADER_LENGTH - 1)
                            If (ReadBuffer(n) <> CMD_ANSWER_ENTER_BOOTLOADER(n)) Then
                                bSuccess = False
                            End If
                        Next n
                    End If

                    ' On success the calling thread is blocked for 1024 + 1 = 1025 ms before the
                    ' OK result is returned.
                    If (bSuccess) Then
                        ' wait 1 second
                        System.Threading.Thread.Sleep(1024 + 1)
                    Else
                        ' A full-length reply that matches neither answer is reported as
                        ' ERROR_ENTER_BOOTLOADER_SPECIFIC, with the received bytes attached.
                        CommunicationError = New SCommunicationError(ECommunicationError.ERROR_ENTER_BOOTLOADER_SPECIFIC, New SCommunicationError.SErrorSpecifier(Of Byte())(ReadBuffer))
                    End If
                Else
                    ' A reply of the wrong length is reported as ERROR_READ_VERSION and also
                    ' carries the buffer.
                    CommunicationError = New SCommunicationError(ECommunicationError.ERROR_READ_VERSION, New SCommunicationError.SErrorSpecifier(Of Byte())(ReadBuffer))
                End If

            End If

            ' An error from TransferData skips every check and is returned unchanged.
            Return CommunicationError

        End Function

    End Class
End Namespace
