' Declares three handset control units that reuse UnknownPDPControlUnit and differ mainly in their
' constants. Each constructor passes the device class, enum and identifier string to the base,
' then stores its own enter-bootloader command code. DMUI_C also answers the unit's security
' challenge: it derives a key with two xorshift32 rounds around an XOR, sends it in one fixed-size
' package and judges the reply. After entering the bootloader, DMUI_C also waits DISCONNECT_DELAY
' before returning. The other two classes add nothing beyond their constants.
Option Explicit On
Option Strict On
Option Infer Off

Imports GarroVik.Communication

Namespace GarroVik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Class DMUI_HSU_FL
        Inherits UnknownPDPControlUnit

#Region "Constants"

        ''' <summary>
        ''' Stored into BootloaderCmd by both constructors; each class in this file uses its own
        ''' value.
        ''' </summary>
        Private Const C_ENTERBOOTLOADER_CMD As Integer = &HD15C

        ''' <summary>
        ''' Identifier string handed to the base constructor together with the enum below.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "DMUI_HSU_FL"

        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.DMUI_HSU_FL

        ''' <summary>
        ''' Friend and Shared, so other code in the assembly can read it without an instance; the
        ''' constructors pass the same enum value directly.
        ''' </summary>
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.PDPHandsetDevices

#End Region

#Region "Constructors & Initialisation"

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PDPHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            BootloaderCmd = C_ENTERBOOTLOADER_CMD
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal bIsCANDevice As Boolean, ByVal oBusType As IControlBox.EnumBUSType)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PDPHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            BootloaderCmd = C_ENTERBOOTLOADER_CMD
        End Sub

#End Region

    End Class

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Class DMUI_C
        Inherits UnknownPDPControlUnit

#Region "Constants"
        ''' <summary>
        ''' DMUI_C's own enter-bootloader code, stored by both constructors below.
        ''' </summary>
        Private Const C_ENTERBOOTLOADER_CMD As Integer = &HB00D

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "DMUI_C"

        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.DMUI_C

        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.PDPHandsetDevices

#End Region

#Region "Constructors & Initialisation"

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PDPHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            BootloaderCmd = C_ENTERBOOTLOADER_CMD
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal bIsCANDevice As Boolean, ByVal oBusType As IControlBox.EnumBUSType)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PDPHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            BootloaderCmd = C_ENTERBOOTLOADER_CMD
        End Sub

#End Region

        ''' <summary>
        ''' Challenge-response unlock: the challenge is turned into a 32-bit key and sent as one
        ''' PDPPackageSize package, and the reply decides the result. A transfer error is returned
        ''' unchanged.
        ''' </summary>
        Protected Overrides Function UnlockProtectedRessource(ByVal iChallenge As System.UInt32) As SCommunicationError
            Dim oReturn As New SCommunicationError(ECommunicationError.Success)

            ' PDPPackageSize must be at least six, or the copy of the two header bytes plus the
            ' four key bytes below throws.
            Dim aDataOut(PDPPackageSize - 1) As Byte
            Dim aDataIn(PDPPackageSize - 1) As Byte
            Dim iLogicTarget As System.UInt32
            Dim aLogicTargetArray As Byte()

            ' Key = xorshift32(xorshift32(challenge) Xor constant); the same challenge always
            ' yields the same key.
            iLogicTarget = Xorshift32(iChallenge)
            iLogicTarget = iLogicTarget Xor 18401527UI
            iLogicTarget = Xorshift32(iLogicTarget)

            ' BitConverter gives host byte order; on a little-endian host the reversal puts the
            ' most significant byte first, in aDataOut(2) through aDataOut(5).
            aLogicTargetArray = BitConverter.GetBytes(iLogicTarget)
            Array.Reverse(aLogicTargetArray) 'Because the PIC16 is Little Endian and .NET seems to handle the Serial data as Big-Endian
            ' Fixed command bytes ahead of the key; any remaining package bytes stay zero.
            aDataOut(0) = &HEF
            aDataOut(1) = &HE6
            System.Array.Copy(aLogicTargetArray, 0, aDataOut, 2, aLogicTargetArray.Length)    'Required Data (Target)

            oReturn = TransferData(aDataOut, PDPPackageSize, aDataIn, PDPPackageSize)
            If oReturn.IsError Then
                Return oReturn
            Else
                ' Only a reply starting with &HE5 is checked further; any other first byte is
                ' taken as success.
                If aDataIn(0) = &HE5 Then
                    'Error Message
                    If aDataIn(2) <> 0 Then    'AnswerCode on Byte 2?
                        ' A non-zero byte 2 in an &HE5 reply is reported as an invalid key, with
                        ' the whole reply attached.
                        Return New SCommunicationError(CType(-(EAT4K_CommunicationErrorBase + (ECommunicationError.UNLOCK_PROTECTEDRESSOURCE_ERROR Or ECommError_ControlBoxErrorsBase.INVALID_SECURITY_KEY)), ECommunicationError), New SCommunicationError.SErrorSpecifier(Of Byte())(aDataIn))
                    ElseIf oReturn.IsError Then
                        Return oReturn
                    Else
                        ' An &HE5 reply with byte 2 equal to zero also counts as success.
                        Return New SCommunicationError(ECommunicationError.Success) 'Heureka. We can be sure the Funtioncall was successful when we get NO Error except A Locking error
                    End If
                Else
                    Return New SCommunicationError(ECommunicationError.Success) 'Heureka. We can be sure the Funtioncall was successful when we get NO Error except A Locking error
                End If
            End If
        End Function


        'from https://en.wikipedia.org/wiki/Xorshift
        Private Function Xorshift32(ByVal iChallange As UInt32) As UInt32
            ' Xorshift32 shifts of 13, 17 and 5 on a UInt32: bits shifted past 32 are dropped, so
            ' no overflow can occur, and the caller's value is unchanged because it is passed
            ' ByVal.
            iChallange = iChallange Xor (iChallange << 13)
            iChallange = iChallange Xor (iChallange >> 17)
            iChallange = iChallange Xor (iChallange << 5)

            Return iChallange
        End Function

        Public Overrides Function EnterBootloader() As SCommunicationError
            ' The base result is kept in the function's implicit return variable, so it is still
            ' returned after the wait.
            EnterBootloader = MyBase.EnterBootloader()

            ' Blocks the calling thread for DISCONNECT_DELAY whether or not entering the
            ' bootloader succeeded, so callers cannot reach the device before the wait ends.
            System.Threading.Thread.Sleep(DISCONNECT_DELAY)
        End Function

    End Class

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> Public Class HSTouchGD32_LIN
        Inherits UnknownPDPControlUnit

#Region "Constants"

        ''' <summary>
        ''' Enter-bootloader code for this unit; note that the identifier string below differs from
        ''' its enum name.
        ''' </summary>
        Private Const C_ENTERBOOTLOADER_CMD As Integer = &HE55E

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "TOUCH_FX_GD32"

        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.TOUCH_FX_GD32_LIN

        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.PDPHandsetDevices

#End Region

#Region "Constructors & Initialisation"

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PDPHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            BootloaderCmd = C_ENTERBOOTLOADER_CMD
        End Sub

        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, ByVal bIsCANDevice As Boolean, ByVal oBusType As IControlBox.EnumBUSType)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.PDPHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
            BootloaderCmd = C_ENTERBOOTLOADER_CMD
        End Sub

#End Region

    End Class

End Namespace
