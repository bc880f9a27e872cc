' Computes 16-bit CRC checksums over byte arrays and strings, either with a bit-by-bit shift loop
' that XORs in &H1021 or with 256-entry lookup tables. The shared constructor fills both tables
' once, before any shared member runs, and the table-driven functions only read them. calcCrc16
' copies a slice of an image and passes it to the bitwise calcChksumCRC16. The byte-array routines
' start the register at &HFFFF and return it with no final inversion, while the string routine
' starts at zero.
Namespace Utilities

  Public Class clsCRC

    ''' <summary>
    ''' Lookup table with 256 entries, indexed by a value masked to 0..255, so every lookup is in
    ''' range; only calculateCRC16CCITT1021 reads it.
    ''' </summary>
    Private Shared aCRC16_CCITT_Table As Integer()
    ''' <summary>
    ''' Second 256-entry table, read by two routines that index it differently: one by the low
    ''' register byte, the other by the high one.
    ''' </summary>
    Private Shared aCRC16_CCITT_Table_XCP_SAMPLE_IMPLEMENTATION As Integer()

    ''' <summary>
    ''' Runs once, before the first access to any shared member, so the tables are filled before a
    ''' table-driven function can use them.
    ''' </summary>
    Shared Sub New()

      aCRC16_CCITT_Table = { _
 &H0, &H1021, &H2042, &H3063, &H4084, &H50A5, &H60C6, &H70E7, _
 &H8108, &H9129, &HA14A, &HB16B, &HC18C, &HD1AD, &HE1CE, &HF1EF, _
 &H1231, &H210, &H3273, &H2252, &H52B5, &H4294, &H72F7, &H62D6, _
 &H9339, &H8318, &HB37B, &HA35A, &HD3BD, &HC39C, &HF3FF, &HE3DE, _
 &H2462, &H3443, &H420, &H1401, &H64E6, &H74C7, &H44A4, &H5485, _
 &HA56A, &HB54B, &H8528, &H9509, &HE5EE, &HF5CF, &HC5AC, &HD58D, _
 &H3653, &H2672, &H1611, &H630, &H76D7, &H66F6, &H5695, &H46B4, _
 &HB75B, &HA77A, &H9719, &H8738, &HF7DF, &HE7FE, &HD79D, &HC7BC, _
 &H48C4, &H58E5, &H6886, &H78A7, &H840, &H1861, &H2802, &H3823, _
 &HC9CC, &HD9ED, &HE98E, &HF9AF, &H8948, &H9969, &HA90A, &HB92B, _
 &H5AF5, &H4AD4, &H7AB7, &H6A96, &H1A71, &HA50, &H3A33, &H2A12, _
 &HDBFD, &HCBDC, &HFBBF, &HEB9E, &H9B79, &H8B58, &HBB3B, &HAB1A, _
 &H6CA6, &H7C87, &H4CE4, &H5CC5, &H2C22, &H3C03, &HC60, &H1C41, _
 &HEDAE, &HFD8F, &HCDEC, &HDDCD, &HAD2A, &HBD0B, &H8D68, &H9D49, _
 &H7E97, &H6EB6, &H5ED5, &H4EF4, &H3E13, &H2E32, &H1E51, &HE70, _
 &HFF9F, &HEFBE, &HDFDD, &HCFFC, &HBF1B, &HAF3A, &H9F59, &H8F78, _
 &H9188, &H81A9, &HB1CA, &HA1EB, &HD10C, &HC12D, &HF14E, &HE16F, _
 &H1080, &HA1, &H30C2, &H20E3, &H5004, &H4025, &H7046, &H6067, _
 &H83B9, &H9398, &HA3FB, &HB3DA, &HC33D, &HD31C, &HE37F, &HF35E, _
 &H2B1, &H1290, &H22F3, &H32D2, &H4235, &H5214, &H6277, &H7256, _
 &HB5EA, &HA5CB, &H95A8, &H8589, &HF56E, &HE54F, &HD52C, &HC50D, _
 &H34E2, &H24C3, &H14A0, &H481, &H7466, &H6447, &H5424, &H4405, _
 &HA7DB, &HB7FA, &H8799, &H97B8, &HE75F, &HF77E, &HC71D, &HD73C, _
 &H26D3, &H36F2, &H691, &H16B0, &H6657, &H7676, &H4615, &H5634, _
 &HD94C, &HC96D, &HF90E, &HE92F, &H99C8, &H89E9, &HB98A, &HA9AB, _
 &H5844, &H4865, &H7806, &H6827, &H18C0, &H8E1, &H3882, &H28A3, _
 &HCB7D, &HDB5C, &HEB3F, &HFB1E, &H8BF9, &H9BD8, &HABBB, &HBB9A, _
 &H4A75, &H5A54, &H6A37, &H7A16, &HAF1, &H1AD0, &H2AB3, &H3A92, _
 &HFD2E, &HED0F, &HDD6C, &HCD4D, &HBDAA, &HAD8B, &H9DE8, &H8DC9, _
 &H7C26, &H6C07, &H5C64, &H4C45, &H3CA2, &H2C83, &H1CE0, &HCC1, _
 &HEF1F, &HFF3E, &HCF5D, &HDF7C, &HAF9B, &HBFBA, &H8FD9, &H9FF8, _
 &H6E17, &H7E36, &H4E55, &H5E74, &H2E93, &H3EB2, &HED1, &H1EF0 _
        }

      aCRC16_CCITT_Table_XCP_SAMPLE_IMPLEMENTATION = New Integer() { _
 &H0, &H1189, &H2312, &H329B, &H4624, &H57AD, &H6536, &H74BF, _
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
 &H7BC7, &H6A4E, &H58D5, &H495C, &H3DE3, &H2C6A, &H1EF1, &HF78 _
}

    End Sub
    ''' <summary>
    ''' Processes each byte most-significant bit first: the byte is moved into bits 8..15 so that
    ''' its current bit lines up with bit 15 of the register. An empty array skips the loop and
    ''' returns 65535. ByRef is not needed, because the array is only read.
    ''' </summary>
    Public Shared Function calcChksumCRC16(ByRef aData As Byte()) As Integer

      Dim i As Integer
      Dim iData As Integer
      Dim iCRC As Integer
      Dim iIndexBit As Integer

      'CLEAR CRC
      iCRC = &HFFFF

      For i = 0 To aData.Length - 1
        ' Multiplying by &H100 shifts the byte into the high half, and the mask keeps it within 16
        ' bits.
        iData = (aData(i) * &H100) And &HFFFF

        For iIndexBit = 0 To 7
          ' When the register's top bit differs from the data bit, the shifted register is XORed
          ' with &H1021; otherwise it is only shifted.
          If ((iCRC Xor iData) And &H8000) = &H8000 Then
            iCRC = ((iCRC * &H2) And &HFFFF) Xor &H1021
          Else
            iCRC = (iCRC * &H2) And &HFFFF
          End If
          ' iData can grow past 16 bits over the eight shifts, at most &HFF0000, but only bit 15
          ' is ever tested.
          iData = iData * 2
        Next iIndexBit
      Next i

      Return iCRC And 65535

    End Function

    ''' <summary>
    ''' Covers the half-open range iStart to iEnd - 1. For example, iStart 4 and iEnd 10 copies
    ''' elements 4..9, six bytes. If iEnd is not greater than iStart, the method throws. An index
    ''' outside bEpromImage raises the array's own range exception.
    ''' </summary>
    Public Shared Function calcCrc16(ByRef bEpromImage As Byte(), ByVal iStart As Integer, ByVal iEnd As Integer) As Integer

      Dim aData As Byte()
      Dim i As Integer
      Dim iLength As Integer
      Dim iCRC16 As Integer

      iLength = iEnd - iStart

      If iLength < 1 Then
        Throw New System.Exception("CRC can not be calculated, because lenght is lower than 1!")
      End If

      ReDim aData(iLength - 1)

      For i = iStart To iEnd - 1
        aData(i - iStart) = bEpromImage(i)
      Next i

      iCRC16 = calcChksumCRC16(aData)

      Return iCRC16

    End Function

    ''' <summary>
    ''' Instance method, so it needs an object, unlike the shared routines. It reads characters
    ''' through the 1-based Mid and uses only the low eight bits of each Asc code, highest bit
    ''' first. The register starts at 0, so an empty string returns 0.
    ''' </summary>
    Function calculateCRC16(ByVal strInput As String) As Integer

      Dim aBitMaksi(0 To 7) As Integer
      Dim i As Integer
      Dim intCheckSumBegin As Integer
      Dim intTavu As Integer
      Dim blnXOR As Boolean
      Dim intCounterbits As Integer
      Dim lngCRCtavu As Long

      For i = 0 To 7
        aBitMaksi(i) = CInt(2 ^ i)
      Next i

      lngCRCtavu = 0
      intCheckSumBegin = 1

      For intCounterbits = intCheckSumBegin To Len(strInput)

        intTavu = Asc(Mid(strInput, intCounterbits, 1))

        For i = 7 To 0 Step -1

          ' Xor has lower precedence than =, so this compares the register's top bit and the
          ' current character bit as two Booleans and XORs the results.
          blnXOR = (lngCRCtavu And 32768) = 32768 Xor (intTavu And aBitMaksi(i)) = aBitMaksi(i)
          ' Keeping only bits 0..14 before doubling drops bit 15, which keeps the register within
          ' 16 bits.
          lngCRCtavu = (lngCRCtavu And 32767) * 2

          If blnXOR Then lngCRCtavu = lngCRCtavu Xor &H1021

        Next i

      Next intCounterbits

      calculateCRC16 = CInt(lngCRCtavu)

    End Function

    ''' <summary>
    ''' Shifts the register right: the low byte XOR the data byte picks the table entry, which is
    ''' then XORed with the high byte moved down. iLength may be shorter than the array, so only a
    ''' prefix is processed; a longer value raises a range exception.
    ''' </summary>
    Friend Shared Function calculateCRC16CCITT_XCP_SAMPLE_IMPLEMENTATION(ByVal aData As Byte(), ByVal iLength As Integer) As Integer

      Dim uCrc16 As Integer
      Dim i As Integer

      'Clear old CRC
      uCrc16 = &HFFFF

      For i = 0 To iLength - 1
        ' And binds tighter than Xor, so the index is (uCrc16 And 255) Xor aData(i), which always
        ' falls within 0..255.
        uCrc16 = aCRC16_CCITT_Table_XCP_SAMPLE_IMPLEMENTATION(uCrc16 And 255 Xor aData(i)) Xor (uCrc16 And 65280) >> 8

      Next i

      Return uCrc16

    End Function

    ''' <summary>
    ''' Shifts the register left: the high byte XOR the data byte selects the entry, and the low
    ''' byte moves up. Table values and the mask keep the result within 16 bits.
    ''' </summary>
    Public Shared Function calculateCRC16CCITT1021(ByVal aData As Byte(), ByVal iLength As Integer) As Integer

      Dim uCrc16 As Integer
      Dim i As Integer

      'Clear old CRC
      uCrc16 = &HFFFF

      For i = 0 To iLength - 1
        ' By precedence this is table(((uCrc16 >> 8) And 255) Xor aData(i)) Xor ((uCrc16 << 8) And
        ' 65280).
        uCrc16 = aCRC16_CCITT_Table((uCrc16 >> 8) And 255 Xor aData(i)) Xor (uCrc16 << 8) And 65280
      Next i

      Return uCrc16

    End Function

    ''' <summary>
    ''' Uses the same left-shifting update as calculateCRC16CCITT1021, but reads the second table.
    ''' </summary>
    Public Shared Function calculateCRC16CCITT1189(ByVal aData As Byte(), ByVal iLength As Integer) As Integer

      Dim uCrc16 As Integer
      Dim i As Integer

      'Clear old CRC
      uCrc16 = &HFFFF

      For i = 0 To iLength - 1
        uCrc16 = aCRC16_CCITT_Table_XCP_SAMPLE_IMPLEMENTATION((uCrc16 >> 8) And 255 Xor aData(i)) Xor (uCrc16 << 8) And 65280
      Next i

      Return uCrc16

    End Function

    ''' <summary>
    ''' Turns the nine ASCII digit characters into bytes and runs them through the left-shifting
    ''' table routine.
    ''' </summary>
    Private Sub calculateCRC16CCITT_Test()

      Dim aData As Byte()
      Dim sData As String
      Dim i As Integer
      Dim iCRC16 As Integer

      sData = "123456789"
      ReDim aData(sData.Length - 1)

      For i = 0 To sData.Length - 1
        aData(i) = CByte(Asc(sData(i)))
      Next

      iCRC16 = calculateCRC16CCITT1021(aData, aData.Length)

    End Sub

  End Class

End Namespace
