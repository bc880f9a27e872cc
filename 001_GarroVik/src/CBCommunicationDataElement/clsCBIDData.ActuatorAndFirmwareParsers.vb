#Region " Imports "

Imports GarroVik.Communication.UART.Accessory.DataTypes
Imports GarroVik.Tools.Utilities

#End Region ' Imports

Namespace CBCommunicationDataElement

  Partial Public Class clsCBIDData
    Inherits clsCBIDDataAbstract

#Region " Get Properties "

#End Region ' Get Properties

#Region " Private Methods "

    ''' <summary>
    ''' Returns "" for Nothing; otherwise "HEX: " plus uppercase two-digit bytes separated by
    ''' spaces, so {10, 255} gives "HEX: 0A FF". An empty array gives "HEX: ".
    ''' </summary>
    Private Function getHexOutput(btar As Byte()) As String

      Dim strOutput As String

      If btar Is Nothing Then

        strOutput = ""

      Else ' input array is ok

        ' Add HEX format
        '
        strOutput = "HEX: " ' do not set is as new line

        For i As Integer = 0 To btar.Length - 1

          strOutput &= IIf(i > 0, " ", "").ToString & Format(btar(i), "X2")

        Next ' i

      End If ' input array is ok

      Return strOutput

    End Function ' getHexOutput

    Private Function parseBranding(i As Long) As String

      Dim strOutput As String = ""

      ' Branding names and numbers are only shown when SessionData.IsLDMember is set; otherwise
      ' one of three fixed texts is returned.
      If SessionData.IsLDMember Then

        ' The first branding with a matching number wins.
        For Each clsTmp As ObjectData.clsBranding In SessionData.Brandings

          If clsTmp.Branding = i Then

            ' Brand currently used in firmware is in the list of known customers, use the name - and list it
            '
            strOutput = $"{clsTmp.Name} ({i})"

            Exit For
          End If
        Next

        ' An empty result means no known branding matched; a name found above always carries the
        ' number in parentheses, so it is never empty.
        If strOutput.Equals(String.Empty) Then

          ' Check known constants for LD branding numbering
          '
          If [Enum].IsDefined(GetType(ObjectData.enBranding), CInt(i)) Then

            strOutput = $"{CType(CInt(i), ObjectData.enBranding).ToString()} ({i})"

          Else

            ' A number found in neither list is shown bare, without a name.
            strOutput = i

          End If ' [Enum].IsDefined

        End If ' strOutput.Equals(String.Empty)

      Else ' LD Member not logged-in

        ' 255 (0xFF) and 65535 (0xFFFF) both read as unlocked, the all-ones value of an 8-bit and
        ' a 16-bit field.
        If (i = 255) Or (i = 65535) Then

          strOutput = "Unlocked (LD)"

        ElseIf i = 0 Then

          strOutput = "Control box is locked!"

        Else ' Customer branded

          ' Show something generic for the customer - other info is confidential
          '
          strOutput = "Customer branded"

        End If

      End If ' SessionData.IsLDMember

      Return strOutput

    End Function ' parseBranding

    ''' <summary>
    ''' Formats five actuator speeds, one "Chan n:" line each, with no newline after the last.
    ''' </summary>
    Private Function parseActuatorSpeed(btar() As Byte) As String

      Dim strDataUnit As String = ""
      Dim valSpeed As Integer
      Dim valValid As Boolean
      Dim dblSpeed As Double
      Dim strSpeed As String
      Dim strOutput As String = ""

      ' The device type only picks the unit label; the scaling below is the same for all devices.
      Select Case oConnDeviceType

        Case Communication.Base.DataTypes.EDevice.eUNIPULSE

          strDataUnit = " [mm/s]"

        Case Communication.Base.DataTypes.EDevice.eMCL,
             Communication.Base.DataTypes.EDevice.eMCLminiCDH,
             Communication.Base.DataTypes.EDevice.eMRF

          strDataUnit = "" ' no unit

        Case Communication.Base.DataTypes.EDevice.eHAWKataxx,
             Communication.Base.DataTypes.EDevice.eHAWKataxxBL,
             Communication.Base.DataTypes.EDevice.eUDU

          strDataUnit = " [mm/s]"

        Case Else

          ' Latest dscp for the LD registers suggests rad/s to be used, rather than generic value, which do not hold any physical meaning
          '
          strDataUnit = " [rad/s]"

      End Select

      Try

        ' Exactly 10 bytes, five channels of 2 bytes, are decoded; any other length or Nothing
        ' returns an empty string, not a hex dump.
        If ((btar IsNot Nothing) AndAlso (btar.Length = 20 / 2)) Then

          For i As Integer = 0 To 5 - 1

            ' Convert 2 bytes speed information for a single actuator channel, one at time, and evaluate it
            '
            valSpeed = clsConvert.convertByteArray2Int(btar, i * 2, 2, False)
            ' Raw 65535 marks a channel without a speed and is printed as "-" with no unit.
            valValid = (valSpeed <> -1)

            ' Speed is in LD registers stored in rad/s but factor of unit_conversion is not to be applied
            ' In case motor does not spec that, then speed is in its generic units containing a factor of encoder ISRs
            ' Conversion of rad/s or 1/ISR to natural unit of the speed (to mm/s) cannot happen because the
            ' MR box cannot obtain particular actuator type information to perform that calculation
            '
            dblSpeed = valSpeed * 2 ^ (-6)

            ' The raw value carries 6 fraction bits: raw 320 gives 320 / 64 = 5.00. N2 uses the
            ' current culture's separators.
            strSpeed = dblSpeed.ToString("N2")

            ' Present information in a conveniently readable format
            '
            strOutput &= "Chan " & (i + 1).ToString & ": " & CStr(IIf(valValid, strSpeed & strDataUnit, "-")) & CStr(IIf(i < 4, vbNewLine, ""))

          Next

        End If ' btar

      Catch ex As Exception

        ' A failure discards the channels already formatted and returns only the dump.
        strOutput = getHexOutput(btar)

      End Try

      Return strOutput

    End Function ' parseActuatorSpeed

    ''' <summary>
    ''' Formats ten real-time motor currents, one "Chan n:" line each.
    ''' </summary>
    Private Function parseRealtimeMotorCurrents(btar() As Byte) As String

      Dim strOutput As New Text.StringBuilder
      Dim shiftFactor As Integer = -10

      ' HAWKataxx, HAWKataxxBL and UDU report current with 9 fraction bits, the others with 10:
      ' raw 1024 reads 2.00 A there and 1.00 A elsewhere.
      Select Case oConnDeviceType

        Case Communication.Base.DataTypes.EDevice.eHAWKataxx,
             Communication.Base.DataTypes.EDevice.eHAWKataxxBL,
             Communication.Base.DataTypes.EDevice.eUDU

          shiftFactor = -9

        Case Else

          shiftFactor = -10

      End Select

      Try

        ' Exactly 20 bytes, ten unsigned 2-byte channels, are decoded; any other length yields an
        ' empty string.
        If ((btar IsNot Nothing) AndAlso (btar.Length = 20 / 1)) Then

          For i As Integer = 0 To 10 - 1

            ' Convert 2 bytes current information for a single actuator channel, one at time, and evaluate it
            '
            Dim nValue As Integer = clsConvert.convertByteArray2UInt(btar, i * 2, 2, False)
            ' Rounded to two decimals: raw 1536 with 10 fraction bits gives 1.50 A.
            Dim dblValue As Double = Math.Round(nValue * (2 ^ shiftFactor), 2)
            Dim dblMaxValue As Double = Math.Round(32767 * (2 ^ shiftFactor), 2)

            Dim strCurrent As String = ""

            If (nValue >= 32767) Then

              strCurrent = "Chan " & (i + 1).ToString() & ": -"

            Else

              strCurrent = "Chan " & (i + 1).ToString() & ": current=" & dblValue.ToString("N2") & " [A]"

            End If

            ' Present information in a conveniently readable format
            '
            If (i = 10 - 1) Then

              ' The last channel gets no line break, so the text ends without a trailing newline.
              strOutput.Append(strCurrent)

            Else

              strOutput.AppendLine(strCurrent)

            End If

          Next

        End If ' btar

      Catch ex As Exception

        ' Channels written before the failure are kept and the dump is appended after them.
        strOutput.AppendLine(getHexOutput(btar))

      End Try

      Return strOutput.ToString()

    End Function ' parseRealtimeMotorCurrents

    Private Function parseMotorCurrents(btar() As Byte) As String

      Dim strOutput As New Text.StringBuilder
      Dim shiftFactor As Integer = -10

      ' Same scaling as the real-time currents: 9 fraction bits for HAWKataxx, HAWKataxxBL and
      ' UDU, 10 otherwise.
      Select Case oConnDeviceType

        Case Communication.Base.DataTypes.EDevice.eHAWKataxx,
             Communication.Base.DataTypes.EDevice.eHAWKataxxBL,
             Communication.Base.DataTypes.EDevice.eUDU

          shiftFactor = -9

        Case Else

          shiftFactor = -10

      End Select

      Try

        ' Exactly 80 bytes: ten channels of 8 bytes holding down average, down maximum, up average
        ' and up maximum, 2 bytes each in that order.
        If ((btar IsNot Nothing) AndAlso (btar.Length = 80 / 1)) Then

          For i As Integer = 0 To 10 - 1

            ' Convert 2 bytes current information for a single actuator channel, one at time, and evaluate it
            '
            Dim downAvg As Integer = clsConvert.convertByteArray2UInt(btar, (i * 8) + 0, 2, False)
            Dim downMax As Integer = clsConvert.convertByteArray2UInt(btar, (i * 8) + 2, 2, False)
            Dim upAvg As Integer = clsConvert.convertByteArray2UInt(btar, (i * 8) + 4, 2, False)
            Dim upMax As Integer = clsConvert.convertByteArray2UInt(btar, (i * 8) + 6, 2, False)
            Dim dblDownAvg As Double = Math.Round(downAvg * (2 ^ shiftFactor), 2)
            Dim dblDownMax As Double = Math.Round(downMax * (2 ^ shiftFactor), 2)
            Dim dblUpAvg As Double = Math.Round(upAvg * (2 ^ shiftFactor), 2)
            Dim dblUpMax As Double = Math.Round(upMax * (2 ^ shiftFactor), 2)
            Dim dblMaxValue As Double = Math.Round(32767 * (2 ^ shiftFactor), 2)

            Dim strCurrents As String = ""

            If (downAvg >= 32767) Then

              strCurrents = "Chan " & (i + 1).ToString() & ": -"

            Else

              strCurrents = "Chan " & (i + 1).ToString() & ": down_avg=" & dblDownAvg.ToString("N2") & "; " &
                                                               "down_max=" & dblDownMax.ToString("N2") & "; " &
                                                               "up_avg=" & dblUpAvg.ToString("N2") & "; " &
                                                               "up_max=" & dblUpMax.ToString("N2") & " [A]"

            End If

            ' Present information in a conveniently readable format
            '
            If (i = 10 - 1) Then

              strOutput.Append(strCurrents)

            Else

              strOutput.AppendLine(strCurrents)

            End If

          Next

        End If ' btar

      Catch ex As Exception

        strOutput.AppendLine(getHexOutput(btar))

      End Try

      Return strOutput.ToString()

    End Function ' parseMotorCurrents

    Private Function parseLifetimeMotorCurrents(btar() As Byte) As String

      Dim strOutput As New Text.StringBuilder
      Dim shiftFactor As Integer = -10

      ' Same scaling as the real-time currents: 9 fraction bits for HAWKataxx, HAWKataxxBL and
      ' UDU, 10 otherwise.
      Select Case oConnDeviceType

        Case Communication.Base.DataTypes.EDevice.eHAWKataxx,
             Communication.Base.DataTypes.EDevice.eHAWKataxxBL,
             Communication.Base.DataTypes.EDevice.eUDU

          shiftFactor = -9

        Case Else

          shiftFactor = -10

      End Select

      Try

        ' Exactly 40 bytes: ten channels of 4 bytes holding lifetime down average, then lifetime
        ' up average.
        If ((btar IsNot Nothing) AndAlso (btar.Length = 40 / 1)) Then

          For i As Integer = 0 To 10 - 1

            ' Convert 2 bytes current information for a single actuator channel, one at time, and evaluate it
            '
            Dim downAvg As Integer = clsConvert.convertByteArray2UInt(btar, (i * 4) + 0, 2, False)
            Dim upAvg As Integer = clsConvert.convertByteArray2UInt(btar, (i * 4) + 2, 2, False)
            Dim dblDownAvg As Double = Math.Round(downAvg * (2 ^ shiftFactor), 2)
            Dim dblUpAvg As Double = Math.Round(upAvg * (2 ^ shiftFactor), 2)
            Dim dblMaxValue As Double = Math.Round(32767 * (2 ^ shiftFactor), 2)

            Dim strCurrent As String = ""

            If (downAvg >= 32767) Then

              strCurrent = "Chan " & (i + 1).ToString() & ": -"

            Else

              strCurrent = "Chan " & (i + 1).ToString() & ": lifetime_down_avg=" & dblDownAvg.ToString("N2") & "; " &
                                                           "lifetime_up_avg=" & dblUpAvg.ToString("N2") & " [A]"

            End If

            ' Present information in a conveniently readable format
            '
            If (i = 10 - 1) Then

              strOutput.Append(strCurrent)

            Else

              strOutput.AppendLine(strCurrent)

            End If

          Next

        End If ' btar

      Catch ex As Exception

        strOutput.AppendLine(getHexOutput(btar))

      End Try

      Return strOutput.ToString()

    End Function ' parseLifetimeMotorCurrents

    Private Function parseActuatorPosition(btar() As Byte) As String

      Dim strDataUnit As String = ""
      Dim bIsSigned As Boolean = False
      Dim nItems As Integer = 4 + 1
      Dim valPos As Integer
      Dim strOutput As String = ""

      Select Case oConnDeviceType

        Case Communication.Base.DataTypes.EDevice.eUNIPULSE

          strDataUnit = " [mm]"

        Case Communication.Base.DataTypes.EDevice.eMCL,
             Communication.Base.DataTypes.EDevice.eMCLminiCDH,
             Communication.Base.DataTypes.EDevice.eMRF

          strDataUnit = "" ' no unit

        Case Communication.Base.DataTypes.EDevice.eHAWKataxx,
             Communication.Base.DataTypes.EDevice.eHAWKataxxBL,
             Communication.Base.DataTypes.EDevice.eUDU

          ' These devices report signed positions, and only channel 1 is shown.
          bIsSigned = True
          nItems = 1
          strDataUnit = " [mm]"

        Case Else

          strDataUnit = " [rad]"

      End Select

      Try

        ' Exactly 10 bytes, five 2-byte channels, are decoded; other lengths give an empty string.
        If ((btar IsNot Nothing) AndAlso (btar.Length = 10 / 1)) Then

          For i As Integer = 0 To 5 - 1

            ' Convert 2 bytes position information for a single actuator channel, one at time, and evaluate it
            '
            If bIsSigned Then

              valPos = clsConvert.convertByteArray2Int(btar, i * 2, 2, False)

            Else

              valPos = clsConvert.convertByteArray2UInt(btar, i * 2, 2, False)

            End If

            ' Speed is in LD registers stored in rad but factor of unit_conversion is not to be applied
            ' In case motor does not spec that, then speed is in its generic units containing a factor of encoder ISRs
            ' Conversion of rad or 1/ISR to natural unit of the speed (to mm) cannot happen because the
            ' MR box cannot obtain particular actuator type information to perform that calculation
            '
            Dim strPos As String = valPos.ToString

            ' Channels past nItems print "-" whatever their bytes hold; the unit is still
            ' appended, as in "Chan 2: - [mm]".
            If i <= (nItems - 1) Then

              ' There are no channels present after number of loadable channels
              '
              If Not bIsSigned Then

                ' Only the unsigned layout treats 65535 as no position; signed values are printed
                ' as read.
                strPos = IIf(valPos = 65535, "-", valPos.ToString).ToString

              End If

            Else ' (i > (nItems - 1))

              strPos = "-"

            End If ' i <= nItems - 1

            ' Present information in a conveniently readable format
            '
            strOutput &= "Chan " & (i + 1).ToString & ": " & strPos & strDataUnit & CStr(IIf(i < 4, vbNewLine, ""))

          Next

        End If ' btar

      Catch ex As Exception

        ' A failure discards the channels already formatted and returns only the dump.
        strOutput = getHexOutput(btar)

      End Try

      Return strOutput

    End Function ' parseActuatorPosition

    Private Function parseFirmwareIdentity(btar() As Byte) As String

      Dim strOutput As String = ""

      ' Bytes 0 to 3 are read; an array shorter than 4 bytes throws and ends in the hex dump.
      Try

        ' Lowest nibble of third byte from the LSB identifies the "Product Line".
        '
        Dim productLine As Integer = btar(3) And &HF
        ' CType does no range check, so the parsed name is only used after IsDefined confirms the
        ' value.
        Dim productLineParsed As FlashTool.DataTypes.EProductLine = CType(productLine, FlashTool.DataTypes.EProductLine)
        Dim strProductLine As String = "NOT DEFINED: " & productLine.ToString()

        If [Enum].IsDefined(GetType(FlashTool.DataTypes.EProductLine), productLine) Then

          strProductLine = productLineParsed.ToString()

        End If ' [Enum].IsDefined

        Dim firmwarePlatform As Integer = btar(2)
        Dim firmwarePlatformParsed As FlashTool.DataTypes.EFWPlatformType = CType(firmwarePlatform, FlashTool.DataTypes.EFWPlatformType)
        Dim strFirmwarePlatform As String = "NOT DEFINED: " & firmwarePlatform.ToString()

        If [Enum].IsDefined(GetType(FlashTool.DataTypes.EFWPlatformType), firmwarePlatform) Then

          strFirmwarePlatform = firmwarePlatformParsed.ToString()

        End If ' [Enum].IsDefined

        ' The internal product type spans 12 bits, the high nibble of byte 0 plus byte 1 shifted
        ' up by 4: bytes 0x35, 0x12 give 3 + 0x120 = 291, and a product variant of 5.
        Dim internalProductType As Integer = (CInt(btar(0)) >> 4) + (CInt(btar(1)) << 4)
        Dim internalProductTypeParsed As Communication.Base.DataTypes.EInternalProductType = CType(internalProductType, Communication.Base.DataTypes.EInternalProductType)
        Dim strInternalProductType As String = "NOT DEFINED: " & internalProductType.ToString()

        If [Enum].IsDefined(GetType(Communication.Base.DataTypes.EInternalProductType), internalProductType) Then

          strInternalProductType = internalProductTypeParsed.ToString()

        End If ' [Enum].IsDefined

        ' Bit allocation: [led_shape.print_shape.controller_id.product_variant]
        '
        ' Lowest nibble of LSB identifies "Internal Product Variant".
        '
        Dim productVariant As Integer = btar(0) And &HF
        Dim productVariantParsed As Communication.Base.DataTypes.EInternalProductVariant = CType(productVariant, Communication.Base.DataTypes.EInternalProductVariant)
        Dim strProductVariant As String = "NOT DEFINED: " & productVariant.ToString()

        ' A variant name is looked up only when the register for this product type lists the
        ' variant; otherwise the text stays "NOT DEFINED: n". If several entries match, the last
        ' one wins.
        If Communication.Base.DataTypes.ProductVariant.GetProductVariant(internalProductTypeParsed).Contains(productVariantParsed) Then

          Dim pvList As List(Of Communication.Base.DataTypes.ProductVariant.SProductVariant) = Communication.Base.DataTypes.ProductVariant.GetProductVariantRegister(internalProductTypeParsed)

          ' Get the descriptive name for product variant for given internal product type
          '
          For Each sProductVariantItem As Communication.Base.DataTypes.ProductVariant.SProductVariant In pvList

            If (sProductVariantItem.ProductVariant = productVariantParsed) Then

              strProductVariant = sProductVariantItem.Name

            End If ' sProductVariantItem.ProductVariant = productVariantParsed
          Next

        End If ' Communication.Base.DataTypes.ProductVariant.GetProductVariant(internalProductTypeParsed).Contains(productVariantParsed)

        ' The high nibble of byte 3 is shown as a plain number from 0 to 15.
        Dim unusedData As Integer = (btar(3) And &HF0) >> 4 ' 2 unused bits

        ' Present the results in pretty string format
        '
        strOutput = String.Format("ProductLine:" &
                          Space(18) & "{0}" & vbNewLine &
                          "FirmwarePlatform:" &
                          Space(10) & "{1}" & vbNewLine &
                          "InternalProductType:" &
                          Space(5) & "{2}" & vbNewLine &
                          "InternalProductVariant:" &
                          Space(2) & "{3}" & vbNewLine &
                          "Unused Data:" &
                          Space(16) & "{4}",
                          strProductLine,
                          strFirmwarePlatform,
                          strInternalProductType,
                          strProductVariant,
                          unusedData.ToString()
                          )

      Catch ex As Exception

        strOutput = "HEX: " ' do not set is as new line

        For i As Integer = 0 To btar.Length - 1

          strOutput &= IIf(i > 0, " ", "").ToString & Format(btar(i), "X2")

        Next ' i

      End Try

      Return strOutput

    End Function ' parseFirmwareIdentity

    Private Function parseHandsetStatusInfo(btar As Byte()) As String

      Dim strOutput As String = ""

      Try

        ' Byte 0 is the declared size of the status block and must be at least 17 for decoding.
        Dim valPixSize As Integer = clsConvert.convertByteArray2UInt(btar, 0, 1, False)
        ' Byte 1 becomes the major version; the minor part is always 0, so the text reads like
        ' "0.0".
        Dim verHandset As New Version(btar(1), 0)

        ' Only major version 0, with a size byte of at least 17 and an array of at least 17 bytes,
        ' is decoded; anything else goes to the unsupported branch.
        If verHandset.Equals(New Version(0, 0)) AndAlso (valPixSize >= 17) AndAlso (btar.Length >= 17) Then

          ' Bytes 2 and 3 are cast to the enum unchecked; values outside it are printed as
          ' "Unknown: n" in the summary.
          Dim handsetTypePar As EHandsetType = btar(2)
          Dim handsetTypeDet As EHandsetType = btar(3)
          Dim handsetDispCmd As EHandsetDisplayCommand = btar(4)
          ' Byte 5 acts as a power of ten for the 2-byte value at offsets 6 and 7; only negative
          ' powers change the text.
          Dim handsetDispValPwr As Integer = clsConvert.convertByteArray2Int(btar, 5, 1, False)
          Dim handsetDispValData As Integer = clsConvert.convertByteArray2Int(btar, 6, 2, False)

          Dim strDispCmd As String = "" ' output string

          Select Case handsetDispCmd

            Case EHandsetDisplayCommand.CMD_DSP_NUM

              ' numeric value to be displayed (e.g. vel/pos/curr)
              '
              strDispCmd = handsetDispValData
              ' A negative power moves the decimal point that many digits from the right: data
              ' 1234 with power -2 gives "12.34". When the number has fewer digits than that,
              ' Insert throws and the whole result becomes the hex dump below.
              If handsetDispValPwr < 0 Then
                '
                ' insert comma 
                '
                strDispCmd = strDispCmd.Insert(strDispCmd.Length + handsetDispValPwr, ".")
              Else
                '
                ' nothing more to do
                '
              End If

            Case EHandsetDisplayCommand.CMD_DSP_SPEED ' 130 = 0b10000010
              '
              ' Speed is displayed
              '
              strDispCmd = "S -"

            Case EHandsetDisplayCommand.CMD_DSP_SPEED2 ' 131  = 0b10000011
              '
              ' Speed2 is displayed. HEX > DEC => 20 022 For DIVA devices, 10 011 For all the other; MCL/MRF/UNI...
              strDispCmd = "S " + handsetDispValData.ToString()

            Case EHandsetDisplayCommand.CMD_DSP_HOT ' 132  = 0b10000100
              '
              ' HOT text is displayed
              '
              strDispCmd = "hot"

            Case EHandsetDisplayCommand.CMD_DSP_ON_HANDSET ' 136  = 0b10001000

              strDispCmd = "CMD_DSP_ON" ' All the segments are displayed

            Case EHandsetDisplayCommand.CMD_DSP_OFF_HANDSET ' 135  = 0b10000111

              strDispCmd = "CMD_DSP_OFF" ' All the segments are turned off

            Case EHandsetDisplayCommand.CMD_DSP_AMPS ' 0b10010000
              '
              ' current to be displayed 0 b 0010 0000 => 10000 HEX
              strDispCmd = "A" + handsetDispValData.ToString()

            Case EHandsetDisplayCommand.CMD_DSP_EFF ' 0b10001001
              ' Color is displayed
              strDispCmd = "E" + handsetDispValData.ToString()

            Case EHandsetDisplayCommand.CMD_DSP_HALL ' 0b10001111
              ' Hall sensor is displayed
              strDispCmd = "H" + handsetDispValData.ToString()

            Case EHandsetDisplayCommand.CMD_DSP_RES ' 0b10001010
              '
              ' reset is requested when /STB is pressed
              '
              strDispCmd = "rES"

            Case EHandsetDisplayCommand.CMD_DSP_BAT ' 0b10001011
              '
              ' communication box is in low battery
              '
              strDispCmd = "bAt"

            Case EHandsetDisplayCommand.CMD_DSP_CAL ' 0b10001100
              '
              ' calibration procedure is initiated
              '
              strDispCmd = "CAL"

            Case EHandsetDisplayCommand.CMD_DSP_ON ' 0b10001101

              strDispCmd = "on"

            Case EHandsetDisplayCommand.CMD_DSP_OFF ' 0b10001110

              strDispCmd = "OFF"

            Case EHandsetDisplayCommand.CMD_DSP_LOC ' 10010001

              strDispCmd = "LOC" ' the current display is locked and cannot be changed

            Case EHandsetDisplayCommand.CMD_DSP_CTRLID ' 11110000

              strDispCmd = "CMD_DSP_CTRLID" 'Control ID has to be displayed

            Case EHandsetDisplayCommand.CMD_DSP_ALLOFF ' 1111 0001 - 0xF1 = 241

              strDispCmd = "CMD_DSP_ALLOFF" 'flash display & all  the LEDs are turned OFF(update display type), even the warnings)

            Case EHandsetDisplayCommand.CMD_DSP_ALLON ' 1111 0010 - 0xF2 = 242

              strDispCmd = "CMD_DSP_ALLON" 'all  the LEDs are on

            Case EHandsetDisplayCommand.CMD_DSP_NONE ' 1111 0011 - 0xF3 = 243

              strDispCmd = "CMD_DSP_NONE" 'all displays are disabled (no updates, no blink)

            Case EHandsetDisplayCommand.CMD_DSP_ALLSEG ' 1111 0100 - 0xF4 = 244

              strDispCmd = "CMD_DSP_ALLSEG" 'all segments are on for all leds (--> 888 for mini_cdh)

            Case EHandsetDisplayCommand.CMD_DSP_POSN ' = 245 

              strDispCmd = "CMD_DSP_POSN" '(0x1111 0101) not implemented in the handset

            Case Else

              strDispCmd = "UNKNOWN"

          End Select

          ' Offsets 8 and 12 each hold a 4-byte word, loaded into the Data field of the structures
          ' whose per-handset views are printed below.
          Dim hstDrvDspMsgs As UInteger = clsConvert.convertByteArray2UInt(btar, 8, 4, False)
          Dim hserDrvDspMsgsBlink As UInteger = clsConvert.convertByteArray2UInt(btar, 12, 4, False)

          Dim hsStructMsg As SHandsetDrv_DSP_Msgs
          Dim hsStructMsgBlink As SHandsetDrv_DSP_Blink

          hsStructMsg.Data = hstDrvDspMsgs
          hsStructMsgBlink.Data = hserDrvDspMsgsBlink

          Dim strHsData As String = ""
          Dim strHsBlinkData As String = ""

          ' Symbols are decoded by the detected type from byte 3, not by the parameterised type
          ' from byte 2.
          Select Case handsetTypeDet

            Case EHandsetType.eHSCA2LL_17,
                 EHandsetType.eHSCA2LL_16

              strHsData = hsStructMsg.HSCW.ToString()
              strHsBlinkData = hsStructMsgBlink.HSCW.ToString()

            Case EHandsetType.eHSCAL

              strHsData = hsStructMsg.HSCLAZ.ToString()
              strHsBlinkData = hsStructMsgBlink.HSCLAZ.ToString()

            Case EHandsetType.eHSDiVA_BL,
                 EHandsetType.eHSDiVA_LL_10,
                 EHandsetType.eHSDiVA_LL_35,
                 EHandsetType.eHSDiVA_LL_10_A1,
                 EHandsetType.eHSDiVA_LL_35_A1,
                 EHandsetType.eHSMCL_L,
                 EHandsetType.eHSMCL_U

              strHsData = hsStructMsg.HSU.ToString()
              strHsBlinkData = hsStructMsgBlink.HSU.ToString()

            Case EHandsetType.eHSCA2_old
              strHsData = "Not appreciable"
              strHsBlinkData = "CMD blink:" & hsStructMsgBlink.CMD
            Case EHandsetType.eUnknown, EHandsetType.eOff
              '
              ' do nothing as heading values already set
              '
              strHsData = "Not appreciable"
              strHsBlinkData = "Not appreciable"
            Case Else
              strHsData = "Unknown Dev-Type: " & hsStructMsg.ToString()
              strHsBlinkData = "Unknown Dev-Type: " & hsStructMsgBlink.ToString()
          End Select
          Dim handsetBlinkType As Integer = btar(16)
          ' Byte 15 is also the top byte of the blink word read from offset 12, so its bit 7 is
          ' both part of that word and the blink flag.
          Dim handsetBlinkState As Boolean = (btar(15) And &H80) <> 0 ' Bit: b7654 3210 = 1000 0000
          Dim handsetBlinkFreq As EBlinkFrequency = btar(17)

          ' A set blink flag with no frequency given is reported as 2 Hz, so a blinking handset is
          ' never listed with frequency eNone.
          If (handsetBlinkState And (handsetBlinkFreq = EBlinkFrequency.eNone)) Then

            handsetBlinkFreq = EBlinkFrequency.eTwoHz

          End If ' handsetBlinkState And (handsetBlinkFreq = EBlinkFrequency.eNone)
          ' Present the results in pretty string format
          '
          strOutput =
                            "Version: " & verHandset.ToString() & Chr(13) & Chr(10) & "HS-Type (Par) / HS-Type (Det):: " & IIf([Enum].IsDefined(GetType(GarroVik.Communication.UART.Accessory.DataTypes.EHandsetType), handsetTypePar), handsetTypePar.ToString(), "Unknown: " & CInt(handsetTypePar).ToString()).ToString & " / " & IIf([Enum].IsDefined(GetType(GarroVik.Communication.UART.Accessory.DataTypes.EHandsetType), handsetTypeDet), handsetTypeDet.ToString(), "Unknown: " & CInt(handsetTypeDet).ToString()).ToString & Chr(13) & Chr(10) &
                            "Display: " & strDispCmd & Chr(13) & Chr(10) &
                            "Symbols: " & strHsData & Chr(13) & Chr(10) &
                            String.Format("Blinking: {0}" & vbNewLine & "Frequence: {1}", strHsBlinkData, IIf([Enum].IsDefined(GetType(EBlinkFrequency), handsetBlinkFreq), handsetBlinkFreq.ToString(), "Unknown: " & CInt(handsetBlinkFreq).ToString()).ToString())

        Else
          ' Every byte from index 2 on is prefixed by a space, because i is never 0 here, and no
          ' "HEX: " label is added.
          strOutput = String.Format(vbNewLine & "- NOT SUPPORTED VERSION -" & vbNewLine)

          strOutput &=
            "Version: " & verHandset.ToString() & vbNewLine

          For i As Integer = 2 To btar.Length - 1
            strOutput &= IIf(i > 0, " ", "").ToString & Format(btar(i), "X2")
          Next
        End If

      Catch ex As Exception

        ' Any exception, such as an index past the end of a short array, replaces all text with a
        ' dump of every byte.
        strOutput = "HEX: " ' do not set is as new line

        For i As Integer = 0 To btar.Length - 1

          strOutput &= IIf(i > 0, " ", "").ToString & Format(btar(i), "X2")

        Next ' i

      End Try

      Return strOutput

    End Function ' parseHandsetStatusInfo

#End Region ' Private Methods

  End Class ' clsCBIDData

End Namespace ' GarroVik.CBCommunicationDataElement
