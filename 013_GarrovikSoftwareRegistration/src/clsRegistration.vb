Imports System
Imports System.IO
Imports System.Text
Imports System.Security
Imports System.Security.Cryptography
Imports System.Management
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Friend Class clsRegistration
    '----------------------------------------------------------------------------
    ' Registration class
    ' Purpose: Handle software activation
    '----------------------------------------------------------------------------


    '-----------------------------------------------------------------------------------------
    ' Properties
    '-----------------------------------------------------------------------------------------
    Private _intCustomerID As Integer = -1                          ' Holds customer ID when determined by generateRequestActivationKey or checkProductKey
    Private _intProductID As Integer = -1                           ' Holds product ID when determined by generateRequestActivationKey or checkProductKey

    ' Holds hardware IDs
    Private strHardwareID_V4 As String = ""
    Private strHardwareID_V3 As String = ""
    Private strHardwareID_V2 As String = ""
    Private strHardwareID_V1 As String = ""
    Private strHardwareID_OldFormat As String = ""

    '-----------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------
    ' Function: generateRequestActivationKey()
    ' Purpose: Generates a request activation key
    ' Returns: ErrorValue: 0 = successful
    ' Parameters: sProductKey: product key to be checked
    '             sRequestActivationKey: request activation key generated
    '-----------------------------------------------------------------------------------------
    Friend Function generateRequestActivationKey(ByVal sProductKey As String, ByRef sRequestActivationKey As String) As Integer

        Dim u8Data(0 To 7) As Byte          ' store of data bytes
        Dim bData(0 To 1) As Byte           ' temporary byte data
        Dim j As Integer 'loop counter
        Dim u16Checksum As Integer          ' calculated checksum
        Dim u16HardwareIDValue As Integer   ' hardware ID
        Dim e As Integer ' loop counter
        Dim c As Integer ' loop counter
        Dim sProdKeyPart As String

        '-----------------------------------------------------------------------------------------
        ' Output string initialisation

        sRequestActivationKey = ""
        '-----------------------------------------------------------------------------------------

        '-----------------------------------------------------------------------------------------
        ' Initial sanity check on the product key

        ' verify the length of the product key
        If sProductKey.Length <> 12 Then Return -10

        'check for valid hex characters
        For e = 0 To sProductKey.Length - 1
            sProdKeyPart = sProductKey.Substring(e, 1).ToUpper
            If "0123456789ABCDEF".Contains(sProdKeyPart) = False Then
                Return -20
            End If
        Next


        ' convert to byte array
        For c = 0 To 5
            u8Data(c) = Val("&H" & sProductKey.Substring(c * 2, 2).ToUpper)
        Next


        ' It is easier fro now to work with the whole array and convert it from BigEndian to LittleEndian and vice versa
        u8Data(0) = u8Data(0) Xor u8Data(5)
        u8Data(1) = u8Data(1) Xor u8Data(5)
        u8Data(2) = u8Data(2) Xor u8Data(5)
        u8Data(3) = u8Data(3) Xor u8Data(5)
        u8Data(4) = u8Data(4) Xor u8Data(5)
        ' u8Data(5) was used for validation and can be ignored now


        ' Extract customer ID
        bData(1) = u8Data(3) Xor 24
        bData(0) = u8Data(1) Xor 138
        _intCustomerID = convertByteArray2Int(bData, 0, 2)

        'Extract Product ID
        bData(1) = u8Data(2) Xor 47
        bData(0) = u8Data(4) Xor 229
        _intProductID = convertByteArray2Int(bData, 0, 2)

        '-----------------------------------------------------------------------------------------
        ' verify the product key

        u16Checksum = calculateChecksum(u8Data, 1, 4)
        If (u8Data(0) <> (u16Checksum And &HFF)) Or _
           (u8Data(5) <> ((u16Checksum >> 8) And &HFF)) Then Return -30

        ' reorganize the array up to the points where the data is copied
        u8Data(0) = u8Data(1)
        u8Data(5) = u8Data(2)
        u8Data(1) = u8Data(3)
        u8Data(2) = u8Data(0)
        u8Data(4) = u8Data(4)
        u8Data(6) = u8Data(5)


        ' calculate the hardwarelocalID of the license version the key is requested for
        u16HardwareIDValue = getLocalHardwareID(_iRequestKeyLicenseVersion)

        ' Combine the hardware ID with the product key checksum
        u8Data(3) = u16HardwareIDValue And &HFF
        u8Data(5) = (u16HardwareIDValue >> 8) And &HFF

        ' calculate the checksum for all the payload
        u16Checksum = calculateChecksum(u8Data, 1, 6)
        'Combine the checksum with the rest of the key
        u8Data(0) = u16Checksum And &HFF
        u8Data(7) = (u16Checksum >> 8) And &HFF

        '-----------------------------------------------------------------------------------------
        ' Add extra security in the sense that a request activation key copied from
        ' the license file will result in invalid activation key because the checksum of the 
        ' request activation key is not the same. Calling CheckActivationKey function can only pass
        ' if the system has all the required files.

        ' It is easier fro now to work with the whole array and convert it from BigEndian to LittleEndian and vice versa
        u8Data(0) = u8Data(0) Xor u8Data(7)
        u8Data(1) = u8Data(1) Xor u8Data(7)
        u8Data(2) = u8Data(2) Xor u8Data(7)
        u8Data(3) = u8Data(3) Xor u8Data(7)
        u8Data(4) = u8Data(4) Xor u8Data(7)
        u8Data(5) = u8Data(5) Xor u8Data(7)
        u8Data(6) = u8Data(6) Xor u8Data(7)
        '-----------------------------------------------------------------------------------------

        'create a formatted output
        For j = 0 To 7
            sRequestActivationKey = sRequestActivationKey & Format(u8Data(j), "X2")
        Next

        Return 0

    End Function
    '-----------------------------------------------------------------------------------------

    Friend ReadOnly Property CustomerID() As Integer
        Get
            Return _intCustomerID
        End Get
    End Property

    Friend ReadOnly Property CustomerIDHexString() As String
        Get
            Return _intCustomerID.ToString("X")
        End Get
    End Property

    Friend ReadOnly Property ProductID() As Integer
        Get
            Return _intProductID
        End Get
    End Property

    Friend ReadOnly Property ProductIDHexString() As String
        Get
            Return _intProductID.ToString("X")
        End Get
    End Property
    '-----------------------------------------------------------------------------------------
    Private Function convertByteArray2Int(ByVal bValue() As Byte, _
                                          ByVal iStart As Integer, _
                                          ByVal iLength As Integer) As Integer
        '-----------------------------------------------------------------------------------------
        ' Convert byte array blocks to integer
        '-----------------------------------------------------------------------------------------
        Dim i As Integer      ' loop variable
        Dim buffer(3) As Byte
        Dim intValue As Integer

        For i = 0 To iLength - 1
            buffer(i) = bValue(iStart + i)
        Next

        intValue = BitConverter.ToInt32(buffer, 0)

        Return intValue

    End Function
    '-----------------------------------------------------------------------------------------
    Friend Function checkProductKey(ByVal sProductKey As String, _
                                    ByRef sCustomerID As String, _
                                    ByRef sProductID As String) As Boolean
        '-----------------------------------------------------------------------------------------
        ' Function: checkProductKey
        ' Purpose: Check a product key for validity
        ' Returns: True: product key is valid
        '          False: product key is invalid
        ' Parameters: sProductKey: product key to be checked
        '             sCustomerID: customer ID of product, empty string if product key invalid
        '             sProductID: product ID of product, empty string if product key invalid
        '-----------------------------------------------------------------------------------------
        Dim u8Data(0 To 7) As Byte          ' store of data bytes
        Dim bData(0 To 1) As Byte           ' temporary byte data
        Dim u16Checksum As Integer          ' calculated checksum
        Dim i As Integer ' loop counter
        Dim j As Integer ' loop counter
        Dim sProdKeyPart As String
        '-----------------------------------------------------------------------------------------
        ' string initialisation
        sCustomerID = ""
        sProductID = ""
        '-----------------------------------------------------------------------------------------
        ' Initial sanity check on the product key

        ' verify the length of the product key
        If sProductKey.Length <> 12 Then Return False

        'check for valid hex characters
        For j = 0 To sProductKey.Length - 1
            sProdKeyPart = sProductKey.Substring(j, 1).ToUpper
            If "0123456789ABCDEF".Contains(sProdKeyPart) = False Then
                Return False
            End If
        Next


        ' convert to byte array
        For i = 0 To 5
            u8Data(i) = Val("&H" & sProductKey.Substring(i * 2, 2).ToUpper)
        Next


        ' It is easier fro now to work with the whole array and convert it from BigEndian to LittleEndian and vice versa
        u8Data(0) = u8Data(0) Xor u8Data(5)
        u8Data(1) = u8Data(1) Xor u8Data(5)
        u8Data(2) = u8Data(2) Xor u8Data(5)
        u8Data(3) = u8Data(3) Xor u8Data(5)
        u8Data(4) = u8Data(4) Xor u8Data(5)
        ' u8Data(5) was used for validation and can be ignored now


        ' Extract customer ID
        bData(1) = u8Data(3) Xor 24
        bData(0) = u8Data(1) Xor 138
        _intCustomerID = convertByteArray2Int(bData, 0, 2)

        'Extract Product ID
        bData(1) = u8Data(2) Xor 47
        bData(0) = u8Data(4) Xor 229
        _intProductID = convertByteArray2Int(bData, 0, 2)

        '-----------------------------------------------------------------------------------------
        ' verify the checksum
        u16Checksum = calculateChecksum(u8Data, 1, 4)

        ' if verified then return the customer ID and product ID and success
        ' if verification failed then return empty customer ID and product ID and failure

        If (u8Data(0) = (u16Checksum And &HFF)) And _
           (u8Data(5) = ((u16Checksum >> 8) And &HFF)) Then
            sCustomerID = _intCustomerID.ToString("X")
            sProductID = _intProductID.ToString("X")
            Return True
        Else
            Return False
        End If
    End Function
    '-----------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------
    ' Function: checkActivationKey()
    ' Purpose: Check request and activation key codes for validity.
    '          Must be called against two license files, one containing a request activation key.
    ' Returns: ErrorValue: 0 = successful 
    ' Parameters: sRequestActivationKey: request activation key (from .key file)
    '             sActivationKey: activation key (from .lic file)
    '-----------------------------------------------------------------------------------------
    Friend Function checkActivationKey(ByVal sRequestActivationKey As String, ByVal sActivationKey As String) As Integer

        Dim u8Data(0 To 7) As Byte          ' store of data bytes
        Dim u16ChecksumKey As Integer       ' checksum for activation key
        Dim u16ChecksumRequestAct As Integer      ' checksum for request activation key
        Dim i As Integer
        Dim e As Integer
        Dim h As Integer

        Dim sProdKeyPart As String
        '-----------------------------------------------------------------------------------------
        ' Initial sanity check for the request activation key
        If sRequestActivationKey.Length <> 16 Then
            Return -10
        Else
            'check for valid hex characters
            For e = 0 To sRequestActivationKey.Length - 1
                sProdKeyPart = sRequestActivationKey.Substring(e, 1).ToUpper
                If "0123456789ABCDEF".Contains(sProdKeyPart) = False Then
                    Return -20
                End If
            Next
        End If
        'verify if the activation key is in a valid format
        If sActivationKey.Length <> 8 Then
            Return -30
        Else
            'check for valid hex characters
            For h = 0 To sActivationKey.Length - 1
                sProdKeyPart = sActivationKey.Substring(h, 1).ToUpper
                If "0123456789ABCDEF".Contains(sProdKeyPart) = False Then
                    Return -40
                End If
            Next
        End If

        '-----------------------------------------------------------------------------------------
        ' First verify the checksum of the request activation key

        ' convert to byte array
        For i = 0 To 7
            u8Data(i) = Val("&H" & sRequestActivationKey.Substring(i * 2, 2).ToUpper)
        Next

        u8Data(0) = u8Data(0) Xor u8Data(7)
        u8Data(1) = u8Data(1) Xor u8Data(7)
        u8Data(2) = u8Data(2) Xor u8Data(7)
        u8Data(3) = u8Data(3) Xor u8Data(7)
        u8Data(4) = u8Data(4) Xor u8Data(7)
        u8Data(5) = u8Data(5) Xor u8Data(7)
        u8Data(6) = u8Data(6) Xor u8Data(7)

        ' calculate the checksum for all the payload (different from the one calculated by the Request Activation Key generator)
        u16ChecksumRequestAct = calculateChecksum(u8Data, 1, 6)

        'Validate the data
        If (u8Data(0) <> (u16ChecksumRequestAct And &HFF)) Or _
           (u8Data(7) <> ((u16ChecksumRequestAct >> 8) And &HFF)) Then
            Return -50
        End If
        '-----------------------------------------------------------------------------------------
        ' Then verify the checksum of the activation key
        '-----------------------------------------------------------------------------------------
        ' convert to byte array 

        For i = 0 To 3
            u8Data(i) = Val("&H" & sActivationKey.Substring(i * 2, 2).ToUpper)
        Next

        ' It is easier fro now to work with the whole array and convert it from BigEndian to LittleEndian and vice versa
        u8Data(0) = u8Data(0) Xor u8Data(3)
        u8Data(1) = u8Data(1) Xor u8Data(3)
        u8Data(2) = u8Data(2) Xor u8Data(3)


        '-----------------------------------------------------------------------------------------
        ' calculate the checksum for all the payload
        u16ChecksumKey = calculateChecksum(u8Data, 1, 2)
        'Validate the data
        If (u8Data(0) <> (u16ChecksumKey And &HFF)) Or _
           (u8Data(3) <> ((u16ChecksumKey >> 8) And &HFF)) Then
            Return -60
        End If


        If (u8Data(2) <> (u16ChecksumRequestAct And &HFF)) Or _
           (u8Data(1) <> ((u16ChecksumRequestAct >> 8) And &HFF)) Then
            Return -70
        End If
        Return 0
    End Function
    '-----------------------------------------------------------------------------------------
    '-----------------------------------------------------------------------------------------
    ' Function: calculateChecksum()
    ' Purpose: Calculates a checksum
    ' Returns: 16-bit checksum
    ' Parameters: aData: array of bytes
    '             iStartOffset: starting offset of data
    '             u16NumBytes: number of bytes to calculate checksum against
    '-----------------------------------------------------------------------------------------
    Private Function calculateChecksum(ByVal aData() As Byte, _
                                       ByVal iStartOffset As Integer, _
                                       ByVal u16NumBytes As Integer) As Integer
        Dim aCrc16Table() As Integer = {&H0, &H1189, &H2312, &H329B, &H4624, &H57AD, &H6536, &H74BF, _
                                        &H8C48, &H9DC1, &HAF5A, &HBED3, &HCA6C, &HDBE5, &HE97E, &HF8F7, _
                                        &H1081, &H108, &H3393, &H221A, &H56A5, &H472C, &H75B7, &H643E, _
                                        &H9CC9, &H8D40, &HBFDB, &HAE52, &HDAED, &HCB64, &HF9FF, &HE876, _
                                        &H2102, &H308B, &H210, &H1399, &H6726, &H76AF, &H4434, &H55BD, _
                                        &HAD4A, &HBCC3, &H8E58, &H9FD1, &HEB6E, &HFAE7, &HC87C, &HD9F5, _
                                        &H3183, &H200A, &H1291, &H318, &H77A7, &H662E, &H54B5, &H453C, _
                                        &HBDCB, &HAC42, &H9ED9, &H8F50, &HFBEF, &HEA66, &HD8FD, &HC974, _
                                        &H4204, &H538D, &H6116, &H709F, &H420, &H15A9, &H2732, &H36BB, _
                                        &HCE4C, &HDFC5, &HED5E, &HFCD7, &H8868, &H99E1, &HAB7A, &HBAF3, _
                                        &H5285, &H430C, &H7197, &H601E, &H14A1, &H528, &H37B3, &H263A, _
                                        &HDECD, &HCF44, &HFDDF, &HEC56, &H98E9, &H8960, &HBBFB, &HAA72, _
                                        &H6306, &H728F, &H4014, &H519D, &H2522, &H34AB, &H630, &H17B9, _
                                        &HEF4E, &HFEC7, &HCC5C, &HDDD5, &HA96A, &HB8E3, &H8A78, &H9BF1, _
                                        &H7387, &H620E, &H5095, &H411C, &H35A3, &H242A, &H16B1, &H738, _
                                        &HFFCF, &HEE46, &HDCDD, &HCD54, &HB9EB, &HA862, &H9AF9, &H8B70, _
                                        &H8408, &H9581, &HA71A, &HB693, &HC22C, &HD3A5, &HE13E, &HF0B7, _
                                        &H840, &H19C9, &H2B52, &H3ADB, &H4E64, &H5FED, &H6D76, &H7CFF, _
                                        &H9489, &H8500, &HB79B, &HA612, &HD2AD, &HC324, &HF1BF, &HE036, _
                                        &H18C1, &H948, &H3BD3, &H2A5A, &H5EE5, &H4F6C, &H7DF7, &H6C7E, _
                                        &HA50A, &HB483, &H8618, &H9791, &HE32E, &HF2A7, &HC03C, &HD1B5, _
                                        &H2942, &H38CB, &HA50, &H1BD9, &H6F66, &H7EEF, &H4C74, &H5DFD, _
                                        &HB58B, &HA402, &H9699, &H8710, &HF3AF, &HE226, &HD0BD, &HC134, _
                                        &H39C3, &H284A, &H1AD1, &HB58, &H7FE7, &H6E6E, &H5CF5, &H4D7C, _
                                        &HC60C, &HD785, &HE51E, &HF497, &H8028, &H91A1, &HA33A, &HB2B3, _
                                        &H4A44, &H5BCD, &H6956, &H78DF, &HC60, &H1DE9, &H2F72, &H3EFB, _
                                        &HD68D, &HC704, &HF59F, &HE416, &H90A9, &H8120, &HB3BB, &HA232, _
                                        &H5AC5, &H4B4C, &H79D7, &H685E, &H1CE1, &HD68, &H3FF3, &H2E7A, _
                                        &HE70E, &HF687, &HC41C, &HD595, &HA12A, &HB0A3, &H8238, &H93B1, _
                                        &H6B46, &H7ACF, &H4854, &H59DD, &H2D62, &H3CEB, &HE70, &H1FF9, _
                                        &HF78F, &HE606, &HD49D, &HC514, &HB1AB, &HA022, &H92B9, &H8330, _
                                        &H7BC7, &H6A4E, &H58D5, &H495C, &H3DE3, &H2C6A, &H1EF1, &HF78}

        Dim u16Crc As Integer             ' calculated CRC-16   
        Dim i As Integer                  ' counter         

        ' set the initial CRC-16 value

        u16Crc = &HFFFF

        For i = iStartOffset To iStartOffset + u16NumBytes - 1
            u16Crc = aCrc16Table((u16Crc And &HFF) Xor aData(i)) Xor ((u16Crc >> 8) And &HFF)
        Next

        ' return the result
        Return u16Crc
    End Function
    '----------------------------------------------------------------------------
    Friend ReadOnly Property HardwareID_V4() As String
        Get
            If strHardwareID_V4 = "" Then
                getLocalHardwareID_V4()
            End If
            Return strHardwareID_V4
        End Get
    End Property

    Friend ReadOnly Property HardwareID_V3() As String
        Get
            If strHardwareID_V3 = "" Then
                getLocalHardwareID_V3()
            End If
            Return strHardwareID_V3
        End Get
    End Property

    Friend ReadOnly Property HardwareID_V2() As String
        Get
            If strHardwareID_V2 = "" Then
                getLocalHardwareID_V2()
            End If
            Return strHardwareID_V2
        End Get
    End Property

    Friend ReadOnly Property HardwareID_V1() As String
        Get
            If strHardwareID_V1 = "" Then
                getLocalHardwareID_V1()
            End If
            Return strHardwareID_V1
        End Get
    End Property

    Friend ReadOnly Property HardwareID_OldFormat() As String
        Get
            If strHardwareID_OldFormat = "" Then
                getLocalHardwareID_OldFormat()
            End If
            Return strHardwareID_OldFormat
        End Get
    End Property

    '----------------------------------------------------------------------------
    Private Function getLocalHardwareID_V4() As Integer
        ' Return codes
        ' Checksum of the hardware ID on success
        ' -10: Hardware ID is empty or none
        ' -100: Exception encountered during execution

        ' Return hardware ID for local machine

        Dim intHWIDChecksum As Integer
        Dim strHWID As String

        Try
            Dim dtmstime As New DateTime

            dtmstime = Now
            strHWID = clsHWFingerprint.GetUniqueHWID_V4
            If strHWID = Nothing Then
                ' Failed to get hardware ID
                Return -10
            End If

            ' Calculate the checksum of the hardware ID
            intHWIDChecksum = getLocalHWIDChecksum(strHWID)
            strHardwareID_V4 = intHWIDChecksum.ToString
            Return intHWIDChecksum

        Catch exp As Exception
            Return -100
        End Try
    End Function

    Private Function getLocalHardwareID_V3() As Integer
        ' Return codes
        ' Checksum of the hardware ID on success
        ' -10: Hardware ID is empty or none
        ' -100: Exception encountered during execution

        ' Return hardware ID for local machine

        Dim intHWIDChecksum As Integer
        Dim strHWID As String

        Try
            Dim dtmstime As New DateTime

            dtmstime = Now
            strHWID = clsHWFingerprint.GetUniqueHWID_V3
            If strHWID = Nothing Then
                ' Failed to get hardware ID
                Return -10
            End If

            ' Calculate the checksum of the hardware ID
            intHWIDChecksum = getLocalHWIDChecksum(strHWID)
            strHardwareID_V3 = intHWIDChecksum.ToString
            Return intHWIDChecksum

        Catch exp As Exception
            Return -100
        End Try
    End Function

    Private Function getLocalHardwareID_V2() As Integer
        ' Return codes
        ' Checksum of the hardware ID on success
        ' -10: Hardware ID is empty or none
        ' -100: Exception encountered during execution

        ' Return hardware ID for local machine

        Dim intHWIDChecksum As Integer
        Dim strHWID As String

        Try
            Dim dtmstime As New DateTime

            dtmstime = Now
            strHWID = clsHWFingerprint.GetUniqueHWID_V2
            If strHWID = Nothing Then
                ' Failed to get hardware ID
                Return -10
            End If

            ' Calculate the checksum of the hardware ID
            intHWIDChecksum = getLocalHWIDChecksum(strHWID)
            strHardwareID_V2 = intHWIDChecksum.ToString
            Return intHWIDChecksum

        Catch exp As Exception
            Return -100
        End Try
    End Function

    '----------------------------------------------------------------------------
    Private Function getLocalHardwareID_V1() As Integer
        ' Return codes
        ' Checksum of the hardware ID on success
        ' -10: Hardware ID is empty or none
        ' -100: Exception encountered during execution

        ' Return hardware ID for local machine

        Dim intHWIDChecksum As Integer
        Dim strHWID As String

        Try
            Dim dtmstime As New DateTime

            dtmstime = Now
            strHWID = clsHWFingerprint.GetUniqueHWID_V1
            If strHWID = Nothing Then
                ' Failed to get hardware ID
                Return -10
            End If

            ' Calculate the checksum of the hardware ID
            intHWIDChecksum = getLocalHWIDChecksum(strHWID)
            strHardwareID_V1 = intHWIDChecksum.ToString
            Return intHWIDChecksum

        Catch exp As Exception
            Return -100
        End Try
    End Function

    Private Function getLocalHWIDChecksum(ByVal sHWID As String) As Integer
        Dim bHWID() As Byte
        Dim intHWIDChecksum As Integer

        If sHWID = Nothing Then
            Return -10
        End If

        ' Convert hardware ID string into array of bytes
        bHWID = System.Text.Encoding.ASCII.GetBytes(sHWID)

        ' Calculate the checksum of the hardware ID
        intHWIDChecksum = calculateChecksum(bHWID, 0, bHWID.Length)
        Return intHWIDChecksum
    End Function

    '----------------------------------------------------------------------------
    ' Use old method to calulcate hardware ID
    Private Function getLocalHardwareID_OldFormat() As Integer
        ' Return codes
        ' Checksum of the processor ID on success
        ' -10: Hardware ID is empty or none
        ' -100: Exception encountered during execution

        Dim bProcID() As Byte
        Dim intProcIDChecksum As Integer
        Dim strProcID As String

        ' Return hardware ID for local machine
        Try
            Dim dtmstime As New DateTime

            dtmstime = Now
            strProcID = getProcessorID()
            If strProcID = Nothing Then
                ' Failed to get processor ID
                Return -10
            End If

            ' Convert processor ID string into array of bytes
            bProcID = System.Text.Encoding.ASCII.GetBytes(strProcID)

            ' Calculate the checksum of the processor ID
            intProcIDChecksum = calculateChecksum(bProcID, 0, bProcID.Length)
            strHardwareID_OldFormat = intProcIDChecksum.ToString

            Return intProcIDChecksum

        Catch exp As Exception
            Return -100
        End Try
    End Function

    Private Function getProcessorID() As String
        ' Return processor serial number
        Dim objMgmtClass As ManagementClass
        Dim objMgmtInstances As ManagementObjectCollection
        Dim objMgmtInstance As ManagementObject
        Dim processorID As String = Nothing

        Dim dtmstime As DateTime = DateTime.Now
        Try
            ' Create the WMI management class for processor information
            objMgmtClass = New ManagementClass("Win32_Processor")

            ' Get the instances of the class
            objMgmtInstances = objMgmtClass.GetInstances()

            ' Get the information from the first processor in the collection (should be only one)
            For Each objMgmtInstance In objMgmtInstances
                processorID = objMgmtInstance.Properties("ProcessorId").Value.ToString()
                Exit For
            Next

            Return processorID

        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
