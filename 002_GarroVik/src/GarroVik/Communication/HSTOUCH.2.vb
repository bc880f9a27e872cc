Imports Garrovik.Communication.USB2LogicDrive

Namespace Garrovik.Communication
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class HSTOUCH
        Inherits UnknownDORTERIOControlUnit

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "HSTOUCH" 'hardware identifier in version information
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.HSTOUCH 'hardware
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.HandsetDevices 'grouping device class for ConnectionInfo

        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper, bIsCANDevice As Boolean)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.HandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

            Me.IsCANDevice = bIsCANDevice
        End Sub

        Public ReadOnly Overrides Property SupportedBootloader As EnumBootloaderClass
            Get
                Return SupportedBootloaderStatic
            End Get
        End Property

        Public ReadOnly Shared Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.PIC Or EnumBootloaderClass.PIC_HSBUS
            End Get
        End Property

        Protected Overrides Function InitSerialInterfaceInternal() As Integer
            ' Switches the adapter before any transfer; the switch result is not checked and this
            ' method always returns 0.
            SwitchUSB2LogicDriveMode(oSerial, EnumUSB2LogicDriveMode.USB2HSBUS, EnumUSB2LogicDriveHSBusMode.HANDSET)     'frontend from now on in HSBUS mode 
            Dim iReturn As Integer = 0
            Return iReturn
        End Function

        Public Overrides Function IsAlive() As Boolean
            ' IsAlive passes the inverse of IsCANDevice, while GetVersion below passes it
            ' unchanged.
            Return IsAlive(EControlTypeID.HS_Touch, Not Me.IsCANDevice)
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            Return GetVersion(EControlTypeID.HS_Touch, SVersionInfo, Me.IsCANDevice, True)
        End Function

        ''' <summary>
        ''' query the version string from the hardware, result e.g. "V100" hardware does not understand command
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetVersionSimpleOld2Digits() As String
            Return GetVersionSimpleOld2Digits(EControlTypeID.HSTOUCH)
        End Function

        ''' <summary>
        ''' query the version string from the hardware, result e.g. "V100"
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetVersionSimple() As String
            Return GetVersionSimple(EControlTypeID.HSTOUCH)
        End Function

        Private Function SendPCConnected() As Integer
            Dim aRet(0) As Byte
            Dim aCmd() As Byte
            aCmd = CMD_SET_CONNECT_PC
            Dim iRetVal As Integer = TransferData(aCmd, CMD_SET_CONNECT_PC_LENGTH, aRet, 0, False)
            System.Threading.Thread.Sleep(100)
            Return iRetVal
        End Function

        Private Function SendPCDisconnect() As Integer
            Dim aRet(0) As Byte
            Dim aCmd() As Byte
            aCmd = CMD_SET_DISCONNECT_PC
            Dim iRetVal As Integer = TransferData(aCmd, CMD_SET_DISCONNECT_PC_LENGTH, aRet, 0, False)
            Return iRetVal
        End Function

        Public Overrides Function Read(ByRef aReadData() As Byte, lAddress As Long, iBytesToRead As Integer) As Integer
            Dim iRet = MyBase.Read(aReadData, lAddress, iBytesToRead)
            ' Only a complete read is checked; a short or failed read returns its count unchanged,
            ' and -13 marks a full read whose structure check fails.
            If iRet = iBytesToRead AndAlso Not CheckParameterStructure(aReadData) Then
                Return -13
            Else
                Return iRet
            End If
        End Function

        ''' <summary>
        ''' validates the structure of the configuration parameters
        ''' </summary>
        ''' <param name="aReadData">ByteArray from control unit with configuration parameters</param>
        ''' <returns>true if valid, false if invalid</returns>
        ''' <remarks></remarks>
        Public Shared Function CheckParameterStructure(aReadData() As Byte) As Boolean
            Dim bCalcCyclicChecksum As Byte = 0
            ' A null array throws here, and data shorter than the computed image size throws when
            ' indexed below.
            If aReadData.Length > 0 AndAlso aReadData(0) = &HCA Then
                Dim iImageSize As Integer = GetParameterImageSizeUsed(aReadData)
                ' Accepts 1 to 252, so the -1 and -2 error codes and sizes 253 and 254 all fail.
                If (iImageSize > 0) And (iImageSize < &HFD) Then
                    Dim bChecksum As Byte = 0
                    ' The last image byte must equal the XOR of all bytes before it, e.g. with
                    ' bytes &HCA, &H01, &HCB the check passes because &HCA Xor &H01 = &HCB.
                    For i = 0 To iImageSize - 1 - 1
                        bCalcCyclicChecksum = bCalcCyclicChecksum Xor aReadData(i)
                        bChecksum = aReadData(i + 1)
                    Next i
                    If bCalcCyclicChecksum = bChecksum Then
                        Return True
                    End If
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' gets the size in the image of the config data
        ''' </summary>
        ''' <param name="aReadData">array of data</param>
        ''' <returns>size of</returns>
        ''' <remarks></remarks>
        Public Shared Function GetParameterImageSizeUsed(aReadData() As Byte) As Integer
            Dim iRet As Integer = -1
            Try
                If aReadData.Length >= 4 Then
                    If aReadData(0) = &HCA Then
                        ' Byte 1 holds the image count and byte 3 the dimension; the length check
                        ' above keeps byte 3 in range.
                        Dim bImageCount As Byte = aReadData(1)
                        iRet = 1
                        iRet += 1
                        Dim iMaxDimension As Integer = aReadData(iRet + 1)
                        ' Size is 8 + count * (2 + 4 * dimension), e.g. count 2 and dimension 3
                        ' give 36; count 0 gives 8.
                        For i = 1 To bImageCount
                            iRet += 2 + 4 * iMaxDimension
                        Next
                        iRet += 5
                        iRet += 1
                    End If
                End If
            Catch ex As Exception
                ' Any exception yields -1, as do a missing &HCA marker or fewer than 4 bytes.
                iRet = -1
            End Try

            If iRet > &HFE Then
                Return -2 'image size too big, the expectation is that even the image for a master has not more than 253 byte
            End If
            Return iRet
        End Function

    End Class
End Namespace
