Imports GarroVik.Communication
Imports GarroVik.Communication.Base.DataTypes

Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler : Implements IDisposable
#Region "Constant Declaration"
#End Region

#Region "utility functions"

  ''' <summary>
  ''' read Internal Product Info from controlbox
  ''' </summary>
  ''' <param name="strInternalProductInfo">string to save Internal Product Info (hex-coded string)</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function readInternalProductInfo(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                          ByRef strInternalProductInfo As String,
                                          Optional bIncludeCRC As Boolean = False) As enCommunicationErrors

    Dim oErr As New GarroVik.Communication.Base.DataTypes.SCommunicationError(
                      GarroVik.Communication.Base.DataTypes.ECommunicationError.No, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "readInternalProductInfo")

    Dim errCode As enCommunicationErrors = enCommunicationErrors.InvalidResponseData

    Dim aByte() As Byte
    Dim iLength As Integer = 0
    Dim iMaxLength As Integer = 0

    iMaxLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.INTERNAL_PRODUCT_INFO,
                                                                      oConnectedControlboxInfo.Controlbox.DeviceType)
    ' Set before any return, so every failure path leaves an empty string.
    strInternalProductInfo = ""

    If oConnectedControlboxInfo.IsControlboxInitialized = False Then
      Return enCommunicationErrors.No_controlbox_initialized
    End If

    aByte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.INTERNAL_PRODUCT_INFO,
                                                                      oConnectedControlboxInfo.Controlbox.DeviceType)
    ' Bytes the read does not fill stay zero.
    Array.Clear(aByte, 0, aByte.Length)

    oErr = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.INTERNAL_PRODUCT_INFO, aByte, iLength)

    ' Only a read whose length equals the expected result length from the parser is accepted. A
    ' shorter or longer answer gives InvalidResponseData and an empty string.
    If (oErr.IsError = False) _
           AndAlso (iLength = iMaxLength) Then

      Try
        Dim iLimit As Integer = 0
        ' With CRC every byte is emitted; without it the last two bytes are dropped. Example: an
        ' 18-byte buffer gives 36 characters with CRC and 32 without.
        If bIncludeCRC Then
          iLimit = aByte.Length - 1           ' without error code
        Else
          iLimit = aByte.Length - 3           ' without error code and CRC
        End If

        ' Each byte becomes two uppercase hex digits, so 10 becomes "0A". When the CRC is left
        ' out, a buffer of two bytes or fewer gives an empty string with No_error.
        For i As Integer = 0 To iLimit
          strInternalProductInfo += Format(aByte(i), "X2")            ' get ASCII coded hex value
        Next
        strInternalProductInfo = strInternalProductInfo.ToUpper
        errCode = enCommunicationErrors.OK

      Catch ex As Exception
        strInternalProductInfo = ""
        errCode = enCommunicationErrors.InvalidResponseData
      End Try

    Else
      errCode = enCommunicationErrors.InvalidResponseData
    End If

    Return errCode

  End Function

  ''' <summary>
  ''' Write Internal Product Info into controlbox
  ''' </summary>
  ''' <param name="strInternalProductInfo">real Internal Product Info as hex-number-string </param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function writeInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
  ByVal strInternalProductInfo As String) As enCommunicationErrors
    Dim bPRODUCT_INFO_PARAMETRIZATION_CODE_OK As Boolean = False
    Dim anInternalProductInfo As Byte()

    ' In VB a Nothing string compares equal to "", so Nothing also returns InvalidData.
    If strInternalProductInfo <> "" Then
      ' check internal product info 
      ' only used in process and supplier programming stand
      If strInternalProductInfo.Length = C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then
        bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = True
        For n As Integer = 0 To strInternalProductInfo.Length - 1
          If "0123456789ABCDEF".ToUpper.Contains(CStr(strInternalProductInfo.Chars(n)).ToUpper) = False Then
            bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = False
          End If
          If bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = False Then Exit For
        Next
      Else
        Return enCommunicationErrors.InvalidData
      End If
      If Not bPRODUCT_INFO_PARAMETRIZATION_CODE_OK Then
        Return enCommunicationErrors.InvalidData
      End If

      ' convert the hex string to a byte array
      ReDim anInternalProductInfo(0 To (strInternalProductInfo.Length \ 2) - 1)
      For n As Integer = 0 To (strInternalProductInfo.Length \ 2) - 1
        ' Val reads "&H" text as hex, so "1F" becomes 31. The check above guarantees two hex
        ' digits, so CByte never gets more than 255.
        anInternalProductInfo(n) = CByte(Val("&H" & strInternalProductInfo.Substring(n * 2, 2)))
      Next
      Return writeInternalProductInfo(oConnectedControlboxInfo, anInternalProductInfo)
    Else
      Return enCommunicationErrors.InvalidData
    End If

  End Function

  ''' <summary>
  ''' Write Internal Product Info into controlbox
  ''' </summary>
  ''' <param name="aInternalProductInfo">real Internal Product Info as byte-array </param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Private Function writeInternalProductInfo(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                    ByVal aInternalProductInfo As Byte()) As enCommunicationErrors

    Dim oErr As New GarroVik.Communication.Base.DataTypes.SCommunicationError(
                       GarroVik.Communication.Base.DataTypes.ECommunicationError.No, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "writeInternalProductInfo")

    Dim errCode As enCommunicationErrors = enCommunicationErrors.WriteInternalProductInfo_failed

    Dim oCB As Communication.Base.CB.IControlBox
    If Not oConnectedControlboxInfo.IsControlboxInitialized Then
      ' An uninitialized box gets a generic UART controlbox on the shared serial port, so the
      ' write methods work before initialization. The read methods return
      ' No_controlbox_initialized instead.
      oCB = _
  New Communication.UART.Base.UnknownXCPOnUARTControlbox(Me.CBCommunicationObject.SerialPort)
    Else
      oCB = oConnectedControlboxInfo.Controlbox
    End If

    If aInternalProductInfo Is Nothing Then
      Return enCommunicationErrors.InvalidData
    End If

    ' Only 8-byte arrays are sent, matching the 16 hex characters checked by the string overload.
    If aInternalProductInfo.Length <> 8 Then
      Return enCommunicationErrors.InvalidData
    End If

    ' fictitious call to avoid compiler warning ("aInternalProductInfo" is never used)
    For lLoop As Integer = 0 To aInternalProductInfo.Length - 1
    Next

    'connect
    oErr = oCB.Connect

    If oErr.IsError Then

      ' try max. 3 times to read the version 
      ' strangely WAITREAD does not work e.g. after an ABORT, reconnect needed
      Dim lLoop As Integer = 0
      ' Or does not short-circuit, so checkCBIsAlive runs on every test, including the one after
      ' the count reaches 3. At worst that is three 50 ms pauses and four alive checks. The write
      ' below runs whether or not the box ever answered, so a dead box shows up as
      ' WriteInternalProductInfo_failed.
      Do Until lLoop >= 3 Or checkCBIsAlive(oConnectedControlboxInfo, False)
        Threading.Thread.Sleep(50)
        lLoop += 1
      Loop

    End If

    oErr = oCB.WriteInternalProductInfo(aInternalProductInfo)
    If oErr.IsError = False Then
      errCode = enCommunicationErrors.OK
    Else
      errCode = enCommunicationErrors.WriteInternalProductInfo_failed
    End If

    Return errCode

  End Function
#End Region

#Region "Clear DriveStatistics"

  ''' <summary>
  ''' clear DriveStatistics in all connected controlboxes
  ''' </summary>
  ''' <param name="dictConnectedControlboxInfoWithErrors">controlboxes that returned an error, with their error</param>
  ''' <param name="lstConnectedControlboxInfo">List of connected control boxes</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Protected Function clearDriveStatisticsAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                  Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    If lstConnectedControlboxInfo Is Nothing Then
      lstConnectedControlboxInfo = ConnectedControlboxInfoList
    End If

    ' The caller's dictionary is always replaced, never added to.
    dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

    ' Every box is tried, even after an earlier one failed. errCode ends as the error of the last
    ' failing box, while dictConnectedControlboxInfoWithErrors holds all of them. An empty list
    ' returns No_error and an empty dictionary.
    For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
      ' The result of IsAlive is not used; the clear runs whatever it returns.
      oConnectedControlboxInfo.Controlbox.IsAlive()

      Dim errCodeTemp As enCommunicationErrors = clearDriveStatistics(oConnectedControlboxInfo)
      If errCodeTemp <> enCommunicationErrors.OK Then
        errCode = errCodeTemp
        ' Add throws if the same entry appears twice in the list and fails both times.
        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errCodeTemp)
      End If
    Next

    Return errCode

  End Function
  ''' <summary>
  ''' clear DriveStatistics in controlbox
  ''' </summary>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Protected Function clearDriveStatistics(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    If oConnectedControlboxInfo.Controlbox.ClearDriveStatistics.IsError Then
      errCode = enCommunicationErrors.ClearFaultMemoryFailed
    End If

    Return errCode
  End Function
#End Region

#Region "Clear Fault Memory"
  ''' <summary>
  ''' clear fault memory all connected controlboxes
  ''' </summary>
  ''' <param name="lstConnectedControlboxInfo">List of connected control boxes</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Protected Function clearFaultMemoryAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                               Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    If lstConnectedControlboxInfo Is Nothing Then
      lstConnectedControlboxInfo = ConnectedControlboxInfoList
    End If

    dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

    ' Same rules as for drive statistics: all boxes are tried, the last error is returned, and the
    ' dictionary is always new.
    For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
      oConnectedControlboxInfo.Controlbox.IsAlive()

      Dim errCodeTemp As enCommunicationErrors = clearFaultMemory(oConnectedControlboxInfo)
      If errCodeTemp <> enCommunicationErrors.OK Then
        errCode = errCodeTemp
        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errCodeTemp)
      End If
    Next

    Return errCode

  End Function
  ''' <summary>
  ''' clear fault memory in controlbox
  ''' </summary>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Protected Function clearFaultMemory(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    If oConnectedControlboxInfo.Controlbox.ClearFaultMemory.IsError Then
      errCode = enCommunicationErrors.ClearFaultMemoryFailed
    End If

    Return errCode
  End Function
#End Region

#Region "Clear Logged Currents"
  ''' <summary>
  ''' clear LoggedCurrents in all connected Controlboxes
  ''' </summary>
  ''' <param name="lstConnectedControlboxInfo">List of connected control boxes</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Protected Function clearLoggedCurrentsAllConnectedControlboxList(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    If lstConnectedControlboxInfo Is Nothing Then
      lstConnectedControlboxInfo = ConnectedControlboxInfoList
    End If

    dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

    ' Same rules as for drive statistics: all boxes are tried, the last error is returned, and the
    ' dictionary is always new.
    For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
      oConnectedControlboxInfo.Controlbox.IsAlive()

      Dim errCodeTemp As enCommunicationErrors = clearLoggedCurrents(oConnectedControlboxInfo)
      If errCodeTemp <> enCommunicationErrors.OK Then
        errCode = errCodeTemp
        dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, errCodeTemp)
      End If
    Next

    Return errCode
  End Function

  ''' <summary>
  ''' clear LoggedCurrents in controlbox
  ''' </summary>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function clearLoggedCurrents(oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors

    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK
    If oConnectedControlboxInfo.Controlbox.ClearCurrents.IsError Then
      errCode = enCommunicationErrors.ClearFaultMemoryFailed
    End If
    Return errCode
  End Function
#End Region

#Region "Handle IU_Characteristic"
  Public Function loadIUCharacteristicFile(ByVal strPath As String,
                                           ByRef strIUCharacteristic As String) As enCommunicationErrors
    ' Cleared before the load, so nothing from the caller's earlier value is passed in.
    strIUCharacteristic = String.Empty
    ' DoEvents lets pending window messages run before the load, so other event handlers can run
    ' at this point.
    System.Windows.Forms.Application.DoEvents()

    Return XmlZipFileHandler.loadIUCharacteristicFile(strPath, strIUCharacteristic)
  End Function

  Public Function saveIUCharacteristicTable(ByVal strFilename As String,
                                            ByVal sIUCharacteristic As String) As enCommunicationErrors
    Return XmlZipFileHandler.saveIUCharacteristicTable(strFilename, sIUCharacteristic)
  End Function

  ''' <summary>
  ''' Check IU_Characteristic
  ''' </summary>
  ''' <param name="strIUCharacteristicString">IU_Characteristic as hex-number-string (32 characters)</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Public Function checkIUCharacteristic(ByVal strIUCharacteristicString As String) As enCommunicationErrors
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    ' 32 hex characters are 16 bytes, the count writeIUCharacteristic sends. The string must not
    ' be Nothing, as Length is read directly.
    If strIUCharacteristicString.Length <> 32 Then
      Return enCommunicationErrors.Invalid_IU_Characteristic
    End If

    If errCode = enCommunicationErrors.OK Then
      For Each c In strIUCharacteristicString
        ' Hex digits are accepted in either case.
        Select Case Char.ToLower(c)
          Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "a"c, "b"c, "c"c, "d"c, "e"c, "f"c

          Case Else
            Return enCommunicationErrors.Invalid_IU_Characteristic
        End Select
      Next

    End If

    Return errCode
  End Function

#Region "IU_Characteristic"

  ''' <summary>
  ''' read IU_Characteristic from controlbox
  ''' </summary>
  ''' <param name="strIUCharacteristic">string to save IU_Characteristic (32 bytes or 34 bytes (with CRC))</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function readIUCharacteristic(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                            ByRef strIUCharacteristic As String,
                                            Optional bIncludeCRC As Boolean = False) As enCommunicationErrors

    Dim oErr As New GarroVik.Communication.Base.DataTypes.SCommunicationError(
                     GarroVik.Communication.Base.DataTypes.ECommunicationError.No, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "readIUCharacteristic")

    Dim errCode As enCommunicationErrors = enCommunicationErrors.InvalidResponseData

    Dim aByte() As Byte
    Dim iLength As Integer = 0
    Dim iMaxLength As Integer = 0

    iMaxLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE,
                                                                      oConnectedControlboxInfo.Controlbox.DeviceType)
    strIUCharacteristic = ""

    If oConnectedControlboxInfo.IsControlboxInitialized = False Then
      Return enCommunicationErrors.No_controlbox_initialized
    End If

    aByte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE,
                                                                      oConnectedControlboxInfo.Controlbox.DeviceType)
    Array.Clear(aByte, 0, aByte.Length)

    oErr = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.IU_CHARACTERISTIC_WORKING_TABLE, aByte, iLength)

    ' Same layout as readInternalProductInfo, with the accepted length taken from the parser for
    ' cb_IUCharacteristic_26.
    If (oErr.IsError = False) _
           AndAlso (iLength = iMaxLength) Then

      Try
        Dim iLimit As Integer = 0
        If bIncludeCRC Then
          iLimit = aByte.Length - 1           ' without error code
        Else
          iLimit = aByte.Length - 3           ' without error code and CRC
        End If

        For i As Integer = 0 To iLimit
          strIUCharacteristic += Format(aByte(i), "X2")            ' get ASCII coded hex value
        Next
        strIUCharacteristic = strIUCharacteristic.ToUpper
        errCode = enCommunicationErrors.OK

      Catch ex As Exception
        strIUCharacteristic = ""
        errCode = enCommunicationErrors.InvalidResponseData
      End Try

    Else
      errCode = enCommunicationErrors.InvalidResponseData
    End If

    Return errCode

  End Function

  ''' <summary>
  ''' Write IU_Characteristic into controlbox
  ''' </summary>
  ''' <param name="strIUCharacteristicString">IUChar as hex-number-string (16 bytes)</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function writeIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                         ByVal strIUCharacteristicString As String) As enCommunicationErrors
    Dim bIUCHARACTERISTIC_OK As Boolean = False
    Dim aIUCharacteristic As Byte()

    If strIUCharacteristicString <> "" Then

      ' 32 characters make the 16 bytes converted below.
      If strIUCharacteristicString.Length = 32 Then
        bIUCHARACTERISTIC_OK = True
        For n As Integer = 0 To strIUCharacteristicString.Length - 1
          If "0123456789ABCDEF".ToUpper.Contains(CStr(strIUCharacteristicString.Chars(n)).ToUpper) = False Then
            bIUCHARACTERISTIC_OK = False
          End If
          If bIUCHARACTERISTIC_OK = False Then Exit For
        Next

      Else
        Return enCommunicationErrors.Invalid_IU_Characteristic
      End If

      If bIUCHARACTERISTIC_OK = False Then
        Return enCommunicationErrors.Invalid_IU_Characteristic
      End If


      ' convert the hex string to a byte array
      ReDim aIUCharacteristic(0 To C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1)
      ' Byte n comes from characters n*2 and n*2+1, so "A0" at the start gives 160 as byte 0.
      For n As Integer = 0 To C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE - 1
        aIUCharacteristic(n) = CByte(Val("&H" & strIUCharacteristicString.Substring(n * 2, 2)))
      Next

      Return writeIUCharacteristic(oConnectedControlboxInfo, aIUCharacteristic)

    Else
      Return enCommunicationErrors.Invalid_IU_Characteristic
    End If

  End Function

  ''' <summary>
  ''' Write IU_Characteristic into controlbox
  ''' </summary>
  ''' <param name="aIUCharacteristic">IU_Characteristic as byte-array (16 bytes)</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function writeIUCharacteristic(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal aIUCharacteristic As Byte()) As enCommunicationErrors

    Dim oErr As New GarroVik.Communication.Base.DataTypes.SCommunicationError(
                       GarroVik.Communication.Base.DataTypes.ECommunicationError.No, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "writeIUCharacteristic")

    Dim errCode As enCommunicationErrors = enCommunicationErrors.WriteIUCharacteristic_failed

    Dim oCB As Communication.Base.CB.IControlBox

    If Not oConnectedControlboxInfo.IsControlboxInitialized Then
      oCB = _
  New Communication.UART.Base.UnknownXCPOnUARTControlbox(Me.CBCommunicationObject.SerialPort)
    Else
      oCB = oConnectedControlboxInfo.Controlbox
    End If

    If aIUCharacteristic Is Nothing Then
      Return enCommunicationErrors.Invalid_IU_Characteristic
    End If

    ' Only 16-byte arrays are sent, as produced by the string overload.
    If aIUCharacteristic.Length <> C_DONGLEDATA_PARAMETERIZATIONINFO_DATETIME_SIZE Then
      Return enCommunicationErrors.Invalid_IU_Characteristic
    End If

    ' fictitious call to avoid compiler warning ("aIUCharacteristic" is never used)
    For lLoop As Integer = 0 To aIUCharacteristic.Length - 1
    Next

    'connect
    oErr = oCB.Connect

    If oErr.IsError Then

      ' try max. 7 times to read the version 
      Dim lLoop As Integer = 0
      Do Until lLoop >= 7 Or checkCBIsAlive(oConnectedControlboxInfo, False)
        ' C_DONGLEDATA_FILENAME_SIZE is 50, so each pause is 50 ms, at most seven pauses or 350
        ' ms. As in writeInternalProductInfo, Or evaluates both sides, and the write runs even if
        ' no check succeeded.
        Threading.Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
        lLoop += 1
      Loop

    End If

    oErr = oCB.WriteIUCharacteristic(aIUCharacteristic)

    If oErr.IsError = False Then
      errCode = enCommunicationErrors.OK
    Else
      errCode = enCommunicationErrors.WriteIUCharacteristic_failed
    End If

    Return errCode

  End Function

#End Region

#End Region

#Region "Handle HW-Calib-Data"
  Public Function loadHWCalibDataFile(ByVal strPath As String,
                                      ByRef strHWCalibData As String) As enCommunicationErrors
    strHWCalibData = String.Empty
    ' DoEvents lets pending window messages run before the load, so other event handlers can run
    ' at this point.
    System.Windows.Forms.Application.DoEvents()

    Return XmlZipFileHandler.loadHWCalibDataFile(strPath, strHWCalibData)
  End Function

  Public Function saveHWCalibDataTable(ByVal strFilename As String,
                                       ByVal sHWCalibData As String) As enCommunicationErrors
    Return XmlZipFileHandler.saveHWCalibDataTable(strFilename, sHWCalibData)
  End Function

  ''' <summary>
  ''' Check HW-Calib-Data
  ''' </summary>
  ''' <param name="strHWCalibDataString">HW-Calib-Data as hex-number-string (112 characters)</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Public Function checkHWCalibData(ByVal strHWCalibDataString As String) As enCommunicationErrors
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK

    ' 112 hex characters are the 56 bytes writeHWCalibData sends. The string must not be Nothing,
    ' as Length is read directly.
    If strHWCalibDataString.Length <> 112 Then
      Return enCommunicationErrors.InvalidCalibrationData
    End If

    If errCode = enCommunicationErrors.OK Then
      For Each c In strHWCalibDataString
        Select Case Char.ToLower(c)
          Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c, "a"c, "b"c, "c"c, "d"c, "e"c, "f"c

          Case Else
            Return enCommunicationErrors.InvalidCalibrationData
        End Select
      Next

    End If

    Return errCode
  End Function

#Region "HW-Calib-Data"

  ''' <summary>
  ''' read HW-Calib-Data from controlbox
  ''' </summary>
  ''' <param name="strHWCalibData">string to save HW-Calib-Data</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function readHWCalibData(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                     ByRef strHWCalibData As String,
                                     Optional bIncludeCRC As Boolean = False) As enCommunicationErrors

    Dim oErr As New GarroVik.Communication.Base.DataTypes.SCommunicationError(
                     GarroVik.Communication.Base.DataTypes.ECommunicationError.No, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "readHWCalibData")

    Dim errCode As enCommunicationErrors = enCommunicationErrors.InvalidResponseData

    Dim aByte() As Byte
    Dim iLength As Integer = 0
    Dim iMaxLength As Integer = 0

    iMaxLength = oConnectedControlboxInfo.CBIDInfoParser.getResultCodeLengthOfControlboxID(ECBIDData.HW_CALIBRATION_DATA_TABLE,
                                                                      oConnectedControlboxInfo.Controlbox.DeviceType)
    strHWCalibData = ""

    If oConnectedControlboxInfo.IsControlboxInitialized = False Then
      Return enCommunicationErrors.No_controlbox_initialized
    End If

    aByte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.HW_CALIBRATION_DATA_TABLE,
                                                                      oConnectedControlboxInfo.Controlbox.DeviceType)
    Array.Clear(aByte, 0, aByte.Length)

    oErr = readIDDataLowLevel(oConnectedControlboxInfo, ECBIDData.HW_CALIBRATION_DATA_TABLE, aByte, iLength)

    ' Same layout as readInternalProductInfo, with the accepted length taken from the parser for
    ' cb_HWCalibData_114.
    If (oErr.IsError = False) _
           AndAlso (iLength = iMaxLength) Then

      Try
        Dim iLimit As Integer = 0
        If bIncludeCRC Then
          iLimit = aByte.Length - 1           ' without error code
        Else
          iLimit = aByte.Length - 3           ' without error code and CRC
        End If

        For i As Integer = 0 To iLimit
          strHWCalibData += Format(aByte(i), "X2")            ' get ASCII coded hex value
        Next
        strHWCalibData = strHWCalibData.ToUpper
        errCode = enCommunicationErrors.OK

      Catch ex As Exception
        strHWCalibData = ""
        errCode = enCommunicationErrors.InvalidResponseData
      End Try

    Else
      errCode = enCommunicationErrors.InvalidResponseData
    End If

    Return errCode

  End Function

  ''' <summary>
  '''Write HW-Calib-Data in controlbox
  ''' </summary>
  ''' <param name="strHWCalibDataString">real strHWCalibData data as hex-number-string </param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function writeHWCalibData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                     ByVal strHWCalibDataString As String) As enCommunicationErrors
    Dim bPRODUCT_INFO_PARAMETRIZATION_CODE_OK As Boolean = False
    Dim aHWCalibData As Byte()

    If strHWCalibDataString <> "" Then

      ' check write HW-Calib-Data_
      ' only used in process and supplier programming stand
      If strHWCalibDataString.Length = 112 Then
        bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = True
        For n As Integer = 0 To strHWCalibDataString.Length - 1
          If "0123456789ABCDEF".ToUpper.Contains(CStr(strHWCalibDataString.Chars(n)).ToUpper) = False Then
            bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = False
          End If
          If bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = False Then Exit For
        Next

      Else
        Return enCommunicationErrors.InvalidCalibrationData
      End If

      If bPRODUCT_INFO_PARAMETRIZATION_CODE_OK = False Then
        Return enCommunicationErrors.InvalidCalibrationData
      End If

      ' convert the hex string to a byte array
      ReDim aHWCalibData(0 To (strHWCalibDataString.Length \ 2) - 1)
      ' Byte n comes from characters n*2 and n*2+1, so "A0" becomes 160.
      For n As Integer = 0 To (strHWCalibDataString.Length \ 2) - 1
        aHWCalibData(n) = CByte(Val("&H" & strHWCalibDataString.Substring(n * 2, 2)))
      Next

      Return writeHWCalibData(oConnectedControlboxInfo, aHWCalibData)

    Else
      Return enCommunicationErrors.InvalidCalibrationData
    End If

  End Function

  ''' <summary>
  ''' Write HW-Calib-Data in controlbox
  ''' </summary>
  ''' <param name="aHWCalibData">real HW-Calib-Data as byte-array </param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx</returns>
  Protected Function writeHWCalibData(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                    ByVal aHWCalibData As Byte()) As enCommunicationErrors

    Dim oErr As New GarroVik.Communication.Base.DataTypes.SCommunicationError(
                       GarroVik.Communication.Base.DataTypes.ECommunicationError.No, "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", "writeHWCalibData")

    Dim errCode As enCommunicationErrors = enCommunicationErrors.ProgramHWCalibDataFailed

    Dim oCB As Communication.Base.CB.IControlBox

    If Not oConnectedControlboxInfo.IsControlboxInitialized Then
      oCB = _
  New Communication.UART.Base.UnknownXCPOnUARTControlbox(Me.CBCommunicationObject.SerialPort)
    Else
      oCB = oConnectedControlboxInfo.Controlbox
    End If

    If aHWCalibData Is Nothing Then
      Return enCommunicationErrors.InvalidCalibrationData
    End If

    ' 56 bytes match the 112 characters checked by the string overload and by checkHWCalibData.
    If aHWCalibData.Length <> 56 Then
      Return enCommunicationErrors.InvalidCalibrationData
    End If

    ' fictitious call to avoid compiler warning ("aHWCalibData" is never used)
    For lLoop As Integer = 0 To aHWCalibData.Length - 1
    Next

    'connect
    oErr = oCB.Connect

    If oErr.IsError Then

      ' try max. 7 times to read the version 
      Dim lLoop As Integer = 0
      ' Same retry as in writeIUCharacteristic: at most seven 50 ms pauses, then the write runs
      ' regardless.
      Do Until lLoop >= 7 Or checkCBIsAlive(oConnectedControlboxInfo, False)
        Threading.Thread.Sleep(C_DONGLEDATA_FILENAME_SIZE)
        lLoop += 1
      Loop

    End If

    oErr = oCB.WriteHWCalibrationData(aHWCalibData)

    If oErr.IsError = False Then
      errCode = enCommunicationErrors.OK
    Else
      errCode = enCommunicationErrors.ProgramHWCalibDataFailed
    End If

    Return errCode

  End Function

  ''' <summary>
  ''' applies strHWCalibDataMergePattern on data and writes result in control and reads controlbox data
  ''' </summary>
  ''' <param name="strHWCalibDataString">data to be merged</param>
  ''' <param name="strHWCalibDataMergePattern">merge pattern; positions marked with "*" are filled with columns of strHWCalibDataString, 
  ''' positions marked with "#" are filled with columns of strUploadedHWCalibData; 
  ''' the function isn't case sensitive</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function mergeAndWriteHWCalibData(oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                       ByVal strHWCalibDataString As String,
                                       ByVal strHWCalibDataMergePattern As String) As enCommunicationErrors
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK
    Dim strUploadedHWCalibData As String = ""
    Dim strMergedHWCalibDataString As String = ""
    ' The read needs an initialized box. So unlike writeHWCalibData, this returns
    ' No_controlbox_initialized on an uninitialized one. The read leaves out the CRC, so the merge
    ' sees only the 56 data bytes.
    errCode = readHWCalibData(oConnectedControlboxInfo, strUploadedHWCalibData)
    If errCode = enCommunicationErrors.OK Then
      errCode = mergeHWCalibData(strHWCalibDataString, strUploadedHWCalibData, strHWCalibDataMergePattern, strMergedHWCalibDataString)
      If errCode = enCommunicationErrors.OK Then
        errCode = writeHWCalibData(oConnectedControlboxInfo, strMergedHWCalibDataString)
      End If
    End If

    Return errCode
  End Function

  ''' <summary>
  ''' applies strHWCalibDataMergePattern on data 
  ''' </summary>
  ''' <param name="strHWCalibDataString">data to be merged</param>
  ''' <param name="strHWCalibDataMergePattern">merge pattern; positions marked with "*" are filled with columns of strHWCalibDataString, 
  ''' positions marked with "#" are filled with columns of strUploadedHWCalibData; 
  ''' the function isn't case sensitive</param>
  ''' <returns>enCommunicationErrors.OK on Success
  ''' or other value from enCommunicationErrors.xxx </returns>
  Protected Function mergeHWCalibData(ByVal strHWCalibDataString As String,
                                       ByVal strUploadedHWCalibData As String,
                                       ByVal strHWCalibDataMergePattern As String,
                                       ByRef strMergedHWCalibDataString As String) As enCommunicationErrors
    ' Results are appended to strMergedHWCalibDataString, which is not cleared here, so the caller
    ' has to pass it empty. The data strings are not checked for hex digits in this method;
    ' writeHWCalibData checks them.
    Dim errCode As enCommunicationErrors = enCommunicationErrors.OK
    Dim bNumberIsActive As Boolean = False
    Dim index As Integer = 0
    Dim amount As Integer = 0
    Dim tmpNumber As String = ""
    Dim tmpIndicator As Char = "-"c
    Dim aHWCalibDataRanges As New List(Of String)

    Try
      'create a list from pattern like {"5*" "1#"  }
      For Each c In strHWCalibDataMergePattern
        If c >= "0"c And c <= "9"c Then
          'add numbers
          bNumberIsActive = True
          tmpNumber = tmpNumber & c
        Else
          If (c = "*"c Or c = "#"c) And bNumberIsActive = True Then
            'add one substr defined by number (and indicator)
            bNumberIsActive = False
            ' CInt fails on a number too large for Integer, and the Catch then returns
            ' Unknown_Error.
            amount = CInt(tmpNumber)
            aHWCalibDataRanges.Add((amount.ToString + c.ToString))
            tmpIndicator = c
          ElseIf (c = "*"c Or c = "#"c) And bNumberIsActive = False Then
            'add one substr defined by letter (and indicator)
            amount = 1

            ' A bare symbol equal to the previous one widens the last range by one byte, also
            ' right after a numbered range, so "5**" gives "6*".
            If c <> tmpIndicator Then
              aHWCalibDataRanges.Add(("1" + c.ToString))
              tmpIndicator = c
            Else
              aHWCalibDataRanges(aHWCalibDataRanges.Count - 1) = CStr(CInt(aHWCalibDataRanges(aHWCalibDataRanges.Count - 1).Remove(aHWCalibDataRanges(aHWCalibDataRanges.Count - 1).Length - 1, 1)) + 1) & c
            End If

          Else
            ' Any other character, including spaces and letters, rejects the whole pattern.
            Return enCommunicationErrors.InvalidPattern
          End If

          index = index + amount
          tmpNumber = ""
        End If
      Next

      'check items
      If errCode = enCommunicationErrors.OK Then
        ' At this point index counts bytes, and the pattern must cover exactly 56 of them. Digits
        ' at the end with no following "*" or "#" add nothing here. Both data strings must be 112
        ' characters, which is 56 bytes each.
        If index <> 56 Then
          errCode = enCommunicationErrors.InvalidPattern
        ElseIf strHWCalibDataString.Length <> 112 Then
          errCode = enCommunicationErrors.InvalidCalibrationData
        ElseIf strUploadedHWCalibData.Length <> 112 Then
          errCode = enCommunicationErrors.InvalidCalibrationData
        End If
      End If

      If errCode = enCommunicationErrors.OK Then
        ' From here on index counts characters, two per byte, so range "3#" copies 6 characters.
        ' Both sources are read at the same offset, so every byte keeps its position and only its
        ' source changes. Example: "50*6#" takes characters 0 to 99 from strHWCalibDataString and
        ' 100 to 111 from strUploadedHWCalibData.
        index = 0
        For Each c In aHWCalibDataRanges
          Dim amountResult As Integer = CInt(c.Remove(c.Length - 1, 1))
          Dim indicatorResult As Char = CChar(c.Substring(c.Length - 1, 1))
          If indicatorResult = "*"c Then
            'insert hardware fingerprint
            strMergedHWCalibDataString = strMergedHWCalibDataString + strHWCalibDataString.Substring(index, amountResult * 2)
          ElseIf indicatorResult = "#"c Then
            'insert hardware upload-fingerprint
            strMergedHWCalibDataString = strMergedHWCalibDataString + strUploadedHWCalibData.Substring(index, amountResult * 2)
          Else
            Return enCommunicationErrors.InvalidPattern
          End If
          index = index + (amountResult * 2)
        Next

      End If
    Catch ex As Exception
      Return enCommunicationErrors.Unknown_Error
    End Try

    Return errCode
  End Function
#End Region

#End Region


End Class
End Namespace
