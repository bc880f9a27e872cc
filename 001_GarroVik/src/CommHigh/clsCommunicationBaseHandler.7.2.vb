#Region "Imports"

Imports System.Threading
Imports Garrovik.Communication
Imports Garrovik.ObjectData
Imports Garrovik.Communication.ControlBoxXCP
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

#End Region ' Imports
Namespace CommHigh
Partial Public MustInherit Class clsCommunicationBaseHandler

#Region "Constants"

#End Region ' Constants

    ''' <summary>
    ''' Uploads current LCL image from Controlbox.
    ''' Beeing used to get current
    ''' hoc image which is currently flashed into the CB.
    ''' </summary>
    ''' <param name="oController">Controller Object</param>
    ''' <param name="oConnectedControlboxInfo">Connected controlbox info</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function uploadLCL(ByVal oController As IPSCreator, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bIgnoreCBSizeCheck As Boolean = False) As enCommunicationErrors

        ' Fetches only the configuration image header. Its length comes from the control box ID
        ' data, then that many bytes are read from the start of the parameter area into LCLImage.
        Dim enCommunicationError As enCommunicationErrors = 0
        Dim iRetVal As Integer = 0


        Dim abHeaderSize() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(enCBIDData.LCLHeaderSize)
        'read header size
        readAndRetryIDDataLowLevel(oConnectedControlboxInfo, enCBIDData.LCLHeaderSize, abHeaderSize, iRetVal, 1, CType(&HFF, EnumXCPErrorPacketCode))

        ' Success needs a positive result here, so a zero result counts as failure. On this path
        ' LCLImage keeps whatever it held before.
        If iRetVal > 0 Then
            ' The size is little-endian over two bytes: byte 0 is low and byte 1 is high. For
            ' example, bytes 0x34, 0x12 give 0x1234 = 4660 bytes. The ID buffer must hold at least
            ' two bytes.
            Dim iLCLHeaderSize = (CInt(abHeaderSize(1)) << 8) + abHeaderSize(0)

            ' A VB array bound is the upper index, so size - 1 gives exactly iLCLHeaderSize bytes.
            ' A size of 0 gives an empty array.
            Dim btHeaderInfo(iLCLHeaderSize - 1) As Byte

            ' The header is read from address 0 of the parameter area, with the length taken from
            ' the ID data.
            iRetVal = oConnectedControlboxInfo.Controlbox.Read(IControlBox.EnumDataLocation.Parameters, btHeaderInfo, 0, iLCLHeaderSize, Nothing)

            If iRetVal > 0 Then
                Me.LCLImage = btHeaderInfo
                enCommunicationError = 0
            Else
                ' After a failed header read, LCLImage is Nothing and never an older image.
                Me.LCLImage = Nothing
                enCommunicationError = enCommunicationErrors.HOC_CANT_READ_LCL_HEADER
            End If

        Else
            enCommunicationError = enCommunicationErrors.HOC_CANT_READ_LCL_HEADERSIZE
        End If

        Return enCommunicationError

    End Function

#Region "2. Kommunikation mit der Steuerung"

#Region "Lesen von der Steuerung (Read)"

    ''' <summary>
    ''' Reading data from the first connected controlbox info into a buffer, provided by caller
    ''' </summary>
    ''' <param name="aDataRead">Buffer into which the user wants to store the data read from controlbox.
    ''' The length of this buffer determines the amount of data which is read from controlbox.</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function readDataFromCB(ByRef aDataRead() As Byte) As enCommunicationErrors
        ' Only the first connected control box is read. The others in the list are not touched.
        Return readDataFromCB(Me.FirstConnectedControlboxInfo, aDataRead)
    End Function

    ''' <summary>
    ''' Reading data from current controlbox info buffer
    ''' </summary>
    ''' <param name="aDataReadPrototype">Buffer used as a prototype to initialize the data buffer for each controlbox in list</param>
    ''' <param name="dictDataRead">Dictionary containing references to data buffer for each controlbox in list</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return dicationary of all controlbox info where the read
    ''' operation has resulted in error. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information.</param>
    ''' <returns>Accordingly error or 0 if successful for at least one controlbox in connected controlbox info list</returns>
    Protected Function readDataFromCB(ByVal aDataReadPrototype() As Byte, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' A new dictionary always replaces whatever the caller passed in. Every box is mapped to
        ' the same prototype array instance.
        dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

        For Each oConnectedControlboxInfo In Me.ConnectedControlboxInfoList
            dictDataRead.Add(oConnectedControlboxInfo, aDataReadPrototype)
        Next 'oCB

        Return readDataFromCB(dictDataRead, dictConnectedControlboxInfoWithErrors)

    End Function

    ''' <summary>
    ''' Reading data from current list of connected controlboxes individually into the buffer that is associated with each controlbox
    ''' in the list.
    ''' </summary>
    ''' <param name="dictDataRead">Dictionary containing references to data buffer for each controlbox in list</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return dicationary of all controlbox info where the read
    ''' operation has resulted in error. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information.</param>
    ''' <returns>Accordingly error or 0 if successful for at least one controlbox in connected controlbox info list.
    ''' This can be used as a deciding factor to check whether at least one controlbox could be read.</returns>
    Protected Function readDataFromCB(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' The result is the error of the last box that failed. Any single failure makes it
        ' non-zero, even when other boxes were read. An empty dictionary gives 0 and an empty
        ' error dictionary.
        Dim enCommunicationError As enCommunicationErrors = 0

        ' The error dictionary is always a fresh instance, even when the caller passed Nothing. It
        ' only ever holds the boxes that failed.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oDataReadPerCBIitem In dictDataRead
            ' Each box reads into its own clone, so the prototype array shared by all entries is
            ' never written into. The clone's length sets how many bytes are read.
            Dim aDataRead As Byte() = CType(oDataReadPerCBIitem.Value.Clone(), Byte())
            Dim enCommunicationError_Item As enCommunicationErrors = readDataFromCB(oDataReadPerCBIitem.Key, aDataRead)
            ' A failed box keeps its original dictionary entry, which is the shared prototype.
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oDataReadPerCBIitem.Key, enCommunicationError_Item)
            Else
                If dictDataRead.ContainsKey(oDataReadPerCBIitem.Key) = True Then
                    dictDataRead(oDataReadPerCBIitem.Key) = aDataRead
                End If
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function readDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead() As Byte) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' Any non-negative result counts as success here, unlike uploadLCL, which needs a positive
        ' one. The read always starts at address 0.
        If oConnectedControlboxInfo.Controlbox.Read(aDataRead, 0, aDataRead.Length) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_READ_FROM_CB
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Reading data from the first connected controlbox info into a buffer, provided by caller
    ''' </summary>
    ''' <param name="aDataRead">Buffer into which the user wants to store the data read from controlbox</param>
    ''' <param name="lngAddress">Address from which the data needs to be read</param>
    ''' <param name="intLength">Amount of data that needs to be read</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function readDataFromCB(ByRef aDataRead() As Byte, ByVal lngAddress As Long, ByVal intLength As Integer) As enCommunicationErrors
        ' Only the first connected control box is read.
        Return readDataFromCB(Me.FirstConnectedControlboxInfo, aDataRead, lngAddress, intLength)
    End Function

    ''' <summary>
    ''' Reading data from current controlbox info buffer
    ''' </summary>
    ''' <param name="aDataReadPrototype">Buffer used as a prototype to initialize the data buffer for each controlbox in list</param>
    ''' <param name="dictDataRead">Dictionary containing references to data buffer for each controlbox in list</param>
    ''' <param name="lngAddress">Address from which the data needs to be read</param>
    ''' <param name="intLength">Amount of data that needs to be read</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return dicationary of all controlbox info where the read
    ''' operation has resulted in error. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information.</param>
    ''' <returns>Accordingly error or 0 if successful for at least one controlbox in connected controlbox info list</returns>
    Protected Function readDataFromCB(ByVal aDataReadPrototype() As Byte, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal lngAddress As Long, ByVal intLength As Integer, Optional ByRef dictConnectedControlboxInfoWithErrors As _
        Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' A new dictionary always replaces the caller's, and every box maps to its own copy of the
        ' prototype array.
        dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

        For Each oConnectedControlboxInfo In Me.ConnectedControlboxInfoList
            dictDataRead.Add(oConnectedControlboxInfo, CType(aDataReadPrototype.Clone(), Byte()))
        Next 'oCB

        Return readDataFromCB(dictDataRead, lngAddress, intLength, dictConnectedControlboxInfoWithErrors)

    End Function

    ''' <summary>
    ''' Reading data from current list of connected controlboxes individually into the buffer that is associated with each controlbox
    ''' in the list.
    ''' </summary>
    ''' <param name="dictDataRead">Dictionary containing references to data buffer for each controlbox in list</param>
    ''' <param name="lngAddress">Addresses from which the data needs to be read</param>
    ''' <param name="intLength">Amount of data that needs to be read</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return dicationary of all controlbox info where the read
    ''' operation has resulted in error. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information.</param>
    ''' <returns>Accordingly error or 0 if successful for at least one controlbox in connected controlbox info list.
    ''' This can be used as a deciding factor to check whether at least one controlbox could be read.</returns>
    Protected Function readDataFromCB(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal lngAddress As Long, ByVal intLength As Integer, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' Same result rule as above: the last failing box's error wins, and an empty dictionary
        ' gives 0.
        Dim enCommunicationError As enCommunicationErrors = 0

        ' This is always a fresh instance that holds only failing boxes.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oDataReadPerCBIitem In dictDataRead
            Dim enCommunicationError_Item As enCommunicationErrors = readDataFromCB(oDataReadPerCBIitem.Key, oDataReadPerCBIitem.Value, lngAddress, intLength)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oDataReadPerCBIitem.Key, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function readDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataRead() As Byte, ByVal lngAddress As Long, ByVal intLength As Integer) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' A negative result is the only failure. Zero or a positive value counts as success.
        If oConnectedControlboxInfo.Controlbox.Read(aDataRead, lngAddress, intLength) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_READ_FROM_CB
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Reading data from the first connected controlbox info into a buffer, provided by caller
    ''' </summary>
    ''' <param name="aDataRead">Buffer into which the user wants to store the data read from controlbox</param>
    ''' <param name="lngAddress">Address from which the data needs to be read</param>
    ''' <param name="intLength">Amount of data that needs to be read</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function readDataFromCB(ByVal EDataLocation As IControlBox.EnumDataLocation, ByRef aDataRead() As Byte, ByVal lngAddress As Long, ByVal intLength As Integer) As enCommunicationErrors
        ' Only the first connected control box is read, from the given data location.
        Return readDataFromCB(Me.FirstConnectedControlboxInfo, EDataLocation, aDataRead, lngAddress, intLength)
    End Function

    ''' <summary>
    ''' Reading data from current controlbox info buffer
    ''' </summary>
    ''' <param name="aDataReadPrototype">Buffer used as a prototype to initialize the data buffer for each controlbox in list</param>
    ''' <param name="dictDataRead">Dictionary containing references to data buffer for each controlbox in list</param>
    ''' <param name="lngAddress">Address from which the data needs to be read</param>
    ''' <param name="intLength">Amount of data that needs to be read</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return dictionary of all controlbox info where the read
    ''' operation has resulted in error. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information.</param>
    ''' <returns>Accordingly error or 0 if successful for at least one controlbox in connected controlbox info list</returns>
    Protected Function readDataFromCB(ByVal aDataReadPrototype() As Byte, ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal EDataLocation As IControlBox.EnumDataLocation, ByVal lngAddress As Long, ByVal intLength As Integer, Optional ByRef dictConnectedControlboxInfoWithErrors As _
        Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' Every box maps to its own copy of the prototype array, and the caller's dictionary is
        ' replaced.
        dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())

        For Each oConnectedControlboxInfo In Me.ConnectedControlboxInfoList
            dictDataRead.Add(oConnectedControlboxInfo, CType(aDataReadPrototype.Clone(), Byte()))
        Next 'oCB

        Return readDataFromCB(dictDataRead, EDataLocation, lngAddress, intLength, dictConnectedControlboxInfoWithErrors)

    End Function

    ''' <summary>
    ''' Reading data from current list of connected controlboxes individually into the buffer that is associated with each controlbox
    ''' in the list.
    ''' </summary>
    ''' <param name="dictDataRead">Dictionary containing references to data buffer for each controlbox in list</param>
    ''' <param name="lngAddress">Addresses from which the data needs to be read</param>
    ''' <param name="intLength">Amount of data that needs to be read</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Return dictionary of all controlbox info where the read
    ''' operation has resulted in error. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information.</param>
    ''' <returns>Accordingly error or 0 if successful for at least one controlbox in connected controlbox info list.
    ''' This can be used as a deciding factor to check whether at least one controlbox could be read.</returns>
    Protected Function readDataFromCB(ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), ByVal EDataLocation As IControlBox.EnumDataLocation, ByVal lngAddress As Long, ByVal intLength As Integer, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' The last failing box's error is returned. Boxes that succeed do not reset it.
        Dim enCommunicationError As enCommunicationErrors = 0

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oDataReadPerCBIitem In dictDataRead
            Dim enCommunicationError_Item As enCommunicationErrors = readDataFromCB(oDataReadPerCBIitem.Key, EDataLocation, oDataReadPerCBIitem.Value, lngAddress, intLength)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oDataReadPerCBIitem.Key, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function readDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal EDataLocation As IControlBox.EnumDataLocation, ByRef aDataRead() As Byte, ByVal lngAddress As Long, ByVal intLength As Integer) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' This goes through the location-aware Read, so the address is taken within EDataLocation.
        If oConnectedControlboxInfo.Controlbox.Read(EDataLocation, aDataRead, lngAddress, intLength, Nothing) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_READ_FROM_CB
        End If

        Return enCommunicationError

    End Function

#End Region ' Lesen von der Steuerung (Read)

#Region "Schreiben zur Steuerung (Write)"

    ''' <summary>
    ''' Writing one byte to the first connected controlbox info
    ''' </summary>
    ''' <param name="oLocation">Data Location</param>
    ''' <param name="btData">Writing one byte(-value)</param>
    ''' <param name="lngAddress">Writing to address</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function writeDataToCB(ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData As Byte, ByVal lngAddress As Long) As enCommunicationErrors
        ' Only the first connected control box is written.
        Return writeDataToCB(Me.FirstConnectedControlboxInfo, oLocation, btData, lngAddress)
    End Function

    ''' <summary>
    ''' Writes the same byte to every connected box. The result and error dictionary follow the same
    ''' rules as the read overloads.
    ''' </summary>
    Protected Function writeDataToCBAllConnectedControlboxList(ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeDataToCB(Me.ConnectedControlboxInfoList, oLocation, btData, lngAddress, dictConnectedControlboxInfoWithErrors)
    End Function

    Protected Function writeDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' This is always a fresh instance. Only boxes whose write failed are added.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim enCommunicationError_Item As enCommunicationErrors = writeDataToCB(oConnectedControlboxInfo, oLocation, btData, lngAddress)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function writeDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData As Byte, ByVal lngAddress As Long) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' The single byte is wrapped in a one-element array so the array-based Write can be used
        ' with length 1.
        Dim btDatas(0) As Byte
        btDatas(0) = btData

        ' Only a negative result is reported as a write failure.
        If oConnectedControlboxInfo.Controlbox.Write(oLocation, btDatas, lngAddress, 1, Nothing) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_WRITE_TO_CB
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Writing data(-values) to the first connected controlbox info
    ''' </summary>
    ''' <param name="oLocation">Data Location</param>
    ''' <param name="btData">Writing data(-values)</param>
    ''' <param name="lngAddress">Writing to address</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function writeDataToCB(ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData() As Byte, ByVal lngAddress As Long) As enCommunicationErrors
        Return writeDataToCB(Me.FirstConnectedControlboxInfo, oLocation, btData, lngAddress)
    End Function

    ''' <summary>
    ''' Writes the same array to every connected box, at the same address in the given location.
    ''' </summary>
    Protected Function writeDataToCBAllConnectedControlboxList(ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData() As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeDataToCB(Me.ConnectedControlboxInfoList, oLocation, btData, lngAddress, dictConnectedControlboxInfoWithErrors)
    End Function

    Protected Function writeDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData() As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim enCommunicationError_Item As enCommunicationErrors = writeDataToCB(oConnectedControlboxInfo, oLocation, btData, lngAddress)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function writeDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal oLocation As IControlBox.EnumDataLocation, ByVal btData() As Byte, ByVal lngAddress As Long) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' The whole array is written. Its length, not a separate argument, sets the byte count.
        If oConnectedControlboxInfo.Controlbox.Write(oLocation, btData, lngAddress, btData.Length, Nothing) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_WRITE_TO_CB
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Writing one byte(-value) to the first connected controlbox info
    ''' </summary>
    ''' <param name="btData">Writing data(-value)</param>
    ''' <param name="lngAddress">Writing to address</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function writeDataToCB(ByVal btData As Byte, ByVal lngAddress As Long) As enCommunicationErrors
        ' Only the first connected control box is written. No data location is given here.
        Return writeDataToCB(Me.FirstConnectedControlboxInfo, btData, lngAddress)
    End Function

    Protected Function writeDataToCBAllConnectedControlboxList(ByVal btData As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeDataToCB(Me.ConnectedControlboxInfoList, btData, lngAddress, dictConnectedControlboxInfoWithErrors)
    End Function

    Protected Function writeDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal btData As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim enCommunicationError_Item As enCommunicationErrors = writeDataToCB(oConnectedControlboxInfo, btData, lngAddress)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function writeDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal btData As Byte, ByVal lngAddress As Long) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        Dim btDatas(0) As Byte
        btDatas(0) = btData

        ' This Write overload takes no data location, unlike the one used by the location-based
        ' overloads.
        If oConnectedControlboxInfo.Controlbox.Write(btDatas, lngAddress, 1) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_WRITE_TO_CB
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Writing data(-values) to the first connected controlbox info
    ''' </summary>
    ''' <param name="btData">Writing data(-values)</param>
    ''' <param name="lngAddress">Writing to address</param>
    ''' <returns>Accordingly error or 0 if successful</returns>
    Protected Function writeDataToCB(ByVal btData() As Byte, ByVal lngAddress As Long) As enCommunicationErrors
        Return writeDataToCB(Me.FirstConnectedControlboxInfo, btData, lngAddress)
    End Function

    Protected Function writeDataToCBAllConnectedControlboxList(ByVal btData() As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Return writeDataToCB(Me.ConnectedControlboxInfoList, btData, lngAddress, dictConnectedControlboxInfoWithErrors)
    End Function

    Protected Function writeDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByVal btData() As Byte, ByVal lngAddress As Long, Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim enCommunicationError_Item As enCommunicationErrors = writeDataToCB(oConnectedControlboxInfo, btData, lngAddress)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    Private Function writeDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal btData() As Byte, ByVal lngAddress As Long) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' The whole array is written at lngAddress, so its length sets the byte count.
        If oConnectedControlboxInfo.Controlbox.Write(btData, lngAddress, btData.Length) < 0 Then
            enCommunicationError = enCommunicationErrors.HOC_CANT_WRITE_TO_CB
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Parameter Download to the first connected controlbox info
    ''' </summary>
    ''' <param name="aDataWrite">Data to write</param>
    ''' <param name="bBeginParameterDownload">Begin a parameter download before writing</param>
    ''' <returns>Accordingly error or 0 if successful.
    ''' </returns>
    Protected Function writeDataToCB(ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True) As Integer
        ' Only the first connected control box gets the parameter download.
        Return writeDataToCB(Me.FirstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
    End Function

    ''' <summary>
    ''' Writing Data to List of connected controlboxes
    ''' </summary>
    ''' <param name="aDataWrite">Data to write</param>
    ''' <param name="bBeginParameterDownload">Begin a parameter download before writing</param>
    ''' <param name="dictConnectedControlboxInfo">Return dictionary of the result of the write
    '''  operation for each controlbox. By default this is set to NOTHING. If NOTHING, it means that the user does not
    ''' require this information. </param>
    ''' <returns>Accordingly error or 0 if successful.
    ''' This can be used as a deciding factor to check whether at least one controlbox could be written.</returns>
    Protected Function writeDataToCBAllConnectedControlboxList(ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        Return writeDataToCB(Me.ConnectedControlboxInfoList, aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
    End Function

    ''' <summary>
    ''' Unlike the other list overloads, this returns the raw Integer results, and the dictionary
    ''' holds every box's result, successes included.
    ''' </summary>
    Protected Function writeDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True, Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer

        Dim iErrorValue As Integer = 0

        ' This is always a fresh instance, even when the caller passed Nothing.
        dictConnectedControlboxInfo = New Dictionary(Of clsConnectedControlboxInfo, Integer)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            Dim iErrorValueForControlBox = writeDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
            dictConnectedControlboxInfo.Add(oConnectedControlboxInfo, iErrorValueForControlBox)
            ' The first non-zero result is kept until a negative one appears, and then the latest
            ' negative one wins. For example, results 5, -2, 7, -3 give -3. Results 0, 5, 7 give
            ' 5.
            If iErrorValue = 0 Or iErrorValueForControlBox < 0 Then
                iErrorValue = iErrorValueForControlBox
            End If
        Next 'oCB

        Return iErrorValue

    End Function

    ''' <summary>
    ''' Writing data to the given controlbox info
    ''' </summary>
    ''' <param name="oConnectedControlboxInfo">Controlbox - Info</param>
    ''' <param name="aDataWrite">Data to write</param>
    ''' <param name="bBeginParameterDownload">Begin a parameter download before writing</param>
    ''' <returns>Result of the parameter download or the write operation</returns>
    Private Function writeDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataWrite() As Byte, Optional bBeginParameterDownload As Boolean = True) As Integer

        ' Starts a parameter download if asked, then writes the whole array from address 0.
        Dim iErrorValue As Integer = 0

        ' With False, no download is started here and the write goes straight to address 0.
        If bBeginParameterDownload Then
            iErrorValue = oConnectedControlboxInfo.Controlbox.BeginParameterDownload
        End If

        ' A non-zero BeginParameterDownload result is returned as is, and nothing is written.
        If iErrorValue = 0 Then
            ' Whatever Write returns is passed back unchanged, so positive values reach the caller
            ' too.
            iErrorValue = oConnectedControlboxInfo.Controlbox.Write(aDataWrite, 0, aDataWrite.Length)
        End If

        Return iErrorValue

    End Function

    Protected Function commitWrittenDataToCB(Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Commits every connected box and collects the failing ones.
        Return commitWrittenDataToCB(Me.ConnectedControlboxInfoList, dictConnectedControlboxInfoWithErrors)
    End Function

    Protected Function commitWrittenDataToCB(lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0

        ' This is always a fresh instance that holds only the boxes whose commit failed.
        dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

        For Each oConnectedControlboxInfo In lstConnectedControlboxInfo
            ' bDongle is False here, so the device error mapping and the S0 step below both apply.
            Dim enCommunicationError_Item As enCommunicationErrors = commitWrittenDataToCB(oConnectedControlboxInfo, False)
            If enCommunicationError_Item <> enCommunicationErrors.Success Then
                enCommunicationError = enCommunicationError_Item
                dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, enCommunicationError_Item)
            End If
        Next 'oCB

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Commits one box. Negative commit results are mapped to application error codes. After a
    ''' non-negative commit, the S0 step runs when SendS0 is set.
    ''' </summary>
    Private Function commitWrittenDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, Optional ByVal bDongle As Boolean = False) As enCommunicationErrors

        Dim enCommunicationError As enCommunicationErrors = 0
        Dim iRetVal As Integer = 0

        Dim enCommitError As EnumXCPCommitError

        ' SendS0 is passed to the commit and also decides the S0 step further down.
        iRetVal = oConnectedControlboxInfo.Controlbox.ParameterCommit(SendS0, enCommitError)

        ' Only an exact 0 waits for the box to come back online. A positive result skips the wait
        ' and is not treated as an error.
        If iRetVal = 0 Then
            Dim iSleepCount As Integer = 0
            ' The box is polled up to 51 times, 30 ms apart, about 1.5 s in total. The loop leaves
            ' as soon as the box is online. A timeout raises no error, and the commit still counts
            ' as successful.
            Do
                If oConnectedControlboxInfo.Controlbox.IsOnline Then
                    Exit Do
                End If
                Thread.Sleep(C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                iSleepCount += 1
            Loop Until iSleepCount > C_DONGLEDATA_FILENAME_SIZE
        End If

        If (iRetVal < 0) Then

            If Not bDongle Then

                ' Only XCP boxes have their error packet inspected. Every other box type gets the
                ' generic commit error.
                If TypeOf (oConnectedControlboxInfo.Controlbox) Is ControlBoxXCP Then

                    If (CByte(oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCode) = &H49) Then
                        enCommunicationError = enCommunicationErrors.HOC_COMMIT_NOT_AVAILABLE
                    ElseIf (CByte(oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCode) = &H50) Then 'XCP Communication error
                        enCommunicationError = enCommunicationErrors.HOC_COMMIT_COM_ERROR
                    ElseIf (CByte(oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCode) = &H47) Then ' XCP Parameter Error

                        ' The extended code is a bit mask of commit error flags, taken from the
                        ' first four bytes of the error packet.
                        Dim uiExtendedErrorCode As UInt32 = 0
                        Try
                            ' With fewer than four bytes the code stays 0. BitConverter reads the
                            ' bytes in host byte order.
                            If oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCodeDataPacket.Length >= 4 Then
                                uiExtendedErrorCode = BitConverter.ToUInt32(oConnectedControlboxInfo.Controlbox.ErrorPacketInfo.ErrorCodeDataPacket, 0)
                            End If
                        Catch ex As Exception
                            ' Any exception while reading the packet, for example a missing
                            ' packet, also leaves the code at 0.
                            uiExtendedErrorCode = 0
                        End Try

                        ' In command-line mode the whole mask is folded into the returned code, so
                        ' several flags stay distinguishable. For example, mask 6 gives
                        ' HOC_COMMIT_XCP_PARAMETER_ERROR - 6.
                        If IsCMDLineMode Then
                            If uiExtendedErrorCode > 0 Then
                                enCommunicationError = CType(enCommunicationErrors.HOC_COMMIT_XCP_PARAMETER_ERROR - CType(uiExtendedErrorCode, Long), enCommunicationErrors)
                            Else
                                enCommunicationError = enCommunicationErrors.HOC_COMMIT_ERROR
                            End If
                        Else
                            ' x And -x keeps only the lowest set bit, computed in Long so the
                            ' negation covers the whole 32-bit range. For example, 12 (binary
                            ' 1100) gives 4, and 0 gives 0.
                            Dim enExtendedErrorCode As enCommunicationErrors = CType((CType(uiExtendedErrorCode, Long) And (-CType(uiExtendedErrorCode, Long))), enCommunicationErrors)
                            ' Each single flag maps to a code below
                            ' HOC_COMMIT_XCP_PARAMETER_ERROR_UNKNOW. For example, flag 4 gives
                            ' UNKNOW - 4, and a zero mask gives UNKNOW itself.
                            enExtendedErrorCode = CType(enCommunicationErrors.HOC_COMMIT_XCP_PARAMETER_ERROR_UNKNOW - CType(enExtendedErrorCode, Long), enCommunicationErrors)

                            ' A flag with no matching enum member falls back to the generic commit
                            ' error.
                            If System.Enum.IsDefined(GetType(enCommunicationErrors), enExtendedErrorCode) Then
                                enCommunicationError = enExtendedErrorCode
                                ' This is reached when the extended code was 0, so no flag is
                                ' reported.
                                If enCommunicationError = enCommunicationErrors.HOC_COMMIT_XCP_PARAMETER_ERROR_UNKNOW Then
                                    enCommunicationError = enCommunicationErrors.HOC_COMMIT_ERROR
                                End If
                            Else
                                enCommunicationError = enCommunicationErrors.HOC_COMMIT_ERROR
                            End If
                            ' In interactive mode the flag dialog is offered on every parameter
                            ' error, whichever code was chosen above.
                            showCommitErrorDebugInfo(uiExtendedErrorCode)
                        End If

                    Else
                        enCommunicationError = enCommunicationErrors.HOC_COMMIT_ERROR
                    End If

                Else
                    enCommunicationError = enCommunicationErrors.HOC_COMMIT_ERROR
                End If

            Else
                ' For dongle data, any negative commit result maps to this one code, and no S0
                ' step follows.
                enCommunicationError = enCommunicationErrors.HOC_LANGUAGE_DONGLEDATA_COMMIT_ERROR
            End If

        Else
            If Not bDongle Then
                If SendS0 Then
                    ' The S0 result replaces the commit's success, so a failing S0 makes the whole
                    ' commit fail.
                    enCommunicationError = sendS0DefaultAdaptive(oConnectedControlboxInfo)
                End If
            End If
        End If

        Return enCommunicationError

    End Function

    ''' <summary>
    ''' Lists every commit error flag contained in the extended code, and only when debug message
    ''' boxes are enabled.
    ''' </summary>
    Private Sub showCommitErrorDebugInfo(ByVal uiSubErrorCode As UInt32)

        If ShowDebugMessagebox Then
            Dim strCaption As String
            strCaption = "Detailed Commit Error Info"

            Dim sBuilder As New StringBuilder
            Dim iActiveFlagsCount As Integer = 0

            For Each enumExtendedErrorValue In System.Enum.GetValues(GetType(EnumXCPCommitError))
                Dim uiExtendedErrorValue As UInt32 = enumExtendedErrorValue

                ' A member counts only when all of its bits are set in the code. Zero-valued
                ' members are skipped, because they would match every code.
                If uiExtendedErrorValue <> 0 And (uiSubErrorCode And uiExtendedErrorValue) = uiExtendedErrorValue Then
                    sBuilder.AppendLine("Error flag set: " & enumExtendedErrorValue.ToString)
                    iActiveFlagsCount += 1
                End If
            Next

            ' The dialog appears only when two or more flags are set. With one flag, the
            ' lowest-bit mapping in the commit already names it.
            If iActiveFlagsCount > 1 Then
                Dim oMessageDialog As New Garrovik.Tools.UserControls.MessageDialog(strCaption, strCaption & ":", sBuilder.ToString, MessageBoxIcon.Exclamation)
                oMessageDialog.ShowDialog()
            End If
        End If

    End Sub

#End Region

#End Region ' 2. Kommunikation mit der Steuerung


End Class
End Namespace
