Option Explicit On

Imports System.Threading
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData

Namespace CommHigh
    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region " Constants "

        '--------------------------------------------------------------------------
        'Constants
        '--------------------------------------------------------------------------


#End Region 'Region " Constants "

#Region " Methods "

        ''' <summary>
        ''' Reads the LCL image of every box in the list. The image or an empty array is stored per
        ''' box, and the error of the last failing box is returned.
        ''' </summary>
        Protected Function uploadLCLAllConnectedControlboxList(
                ByVal oController As IPSCreator,
                ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                Optional bIgnoreCBSizeCheck As Boolean = False,
                Optional bSendConnect As Boolean = True,
                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            ' Only Nothing selects ConnectedControlboxInfoList. An empty list passed in is kept,
            ' and the method then returns Success with empty dictionaries.
            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            'Delete old data
            dictDataRead = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            Dim oTmpError As enCommunicationErrors = 0
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            Dim dictTmpDataRead As New Dictionary(Of clsConnectedControlboxInfo, Byte())
            'Read in data and exit if an error occured
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    Me.connectControlbox(oConnectedControlboxInfo)
                End If
                ' uploadLCL leaves its image in the shared LCLImage property. The image has to be
                ' taken right after the call, before the next box overwrites it.
                Dim oErrorResult As enCommunicationErrors = Me.uploadLCL(oController, oConnectedControlboxInfo, bIgnoreCBSizeCheck)
                If oErrorResult <> 0 Then
                    ' Only the error of the last failing box is returned. The errors of all
                    ' failing boxes are kept in dictConnectedControlboxInfoWithErrors.
                    oTmpError = oErrorResult
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oErrorResult)
                    ' Failed boxes still get an entry with an empty array, so every box in the
                    ' list has a key in the result. A box listed twice makes Dictionary.Add throw
                    ' an ArgumentException.
                    dictTmpDataRead.Add(oConnectedControlboxInfo, New Byte() {})
                Else
                    ' Each successful uploadLCL allocates a new array, so the arrays stored per
                    ' box are distinct.
                    dictTmpDataRead.Add(oConnectedControlboxInfo, Me.LCLImage)
                End If
            Next

            ' The caller's dictionary is replaced only after all boxes were read. Until then it
            ' holds the empty dictionary created above.
            dictDataRead = dictTmpDataRead

            Return oTmpError

        End Function

        ''' <summary>
        ''' Uploads the LCL of the connected controlbox, stores them internally in 'LCLImage'
        ''' </summary>
        ''' <param name="oController">reference to the PSCreator</param>
        ''' <param name="oConnectedControlboxInfo">connected controlbox and related information for which the action is performed</param>
        ''' <param name="bIgnoreCBSizeCheck">Should an error be returned if the size of the data to be read from the controlbox goes beyond the bounds of the controlbox?</param>
        ''' <returns>an error of enum type enCommunicationErrors in case of an error or 'enCommunicationErrors.OK' if not errors occured </returns>
        Protected Function uploadLCL(ByVal oController As IPSCreator,
                                     ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                     Optional ByVal bIgnoreCBSizeCheck As Boolean = False) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK

            'declare useful variables
            Dim oPrevLastOCommError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            'Local variable used for CB data exchange
            'Read CB device data to local image
            Dim iNumOfElementsRead As Integer = 0
            ' The buffer is sized for the LCL length entry of this box's device type.
            Dim abtReadData() As Byte = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(ECBIDData.LENGTH_OF_LOCAL_PARAM, oConnectedControlboxInfo.Controlbox.DeviceType)
            Dim retError As EXCPErrorPacketCode = EXCPErrorPacketCode.UNDEFINED_E

            ' Success is judged only by the number of elements read. retError is not evaluated
            ' afterwards.
            Me.readIDDataLowLevelRetry(oConnectedControlboxInfo, ECBIDData.LENGTH_OF_LOCAL_PARAM, abtReadData, iNumOfElementsRead, 1, retError)

            'Get the length and convert from little to big endian (Motorola to intel low to high)
            If iNumOfElementsRead > 0 Then
                ' Low byte is at index 0 and high byte at index 1, so bytes 0x34, 0x12 give 0x1234
                ' = 4660 bytes of image. Only the first two bytes of the buffer are used.
                Dim uiLength As Integer = (CInt(abtReadData(1)) << 8) + abtReadData(0)
                ' A VB array bound is the upper index, so this allocates exactly uiLength bytes. A
                ' length of 0 gives an empty array.
                Dim abtLCLImage As Byte() = New Byte(uiLength - 1) {}
                'Read LCL image
                oPrevLastOCommError = oConnectedControlboxInfo.Controlbox.Read(EDataLocation.LCL, abtLCLImage, 0, uiLength)
                If Not oPrevLastOCommError.IsError Then
                    'Read was successfull -> Store LCL image
                    Me.LCLImage = abtLCLImage
                    oTmpError = enCommunicationErrors.OK
                Else
                    'Read failed
                    'Reset internal LCL parameter image
                    Me.LCLImage = Nothing
                    'Set error occured
                    oTmpError = enCommunicationErrors.ErrorReadLCLImageFromCB
                End If
            Else
                ' LCLImage is not touched on this path and keeps whatever image it held before.
                oTmpError = enCommunicationErrors.ErrorReadLCLFromCB
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Read a certain number of bytes from the dedicated address into a buffer from a specific <see cref="clsConnectedControlboxInfo"/>
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="aDataRead">Reference to the buffer for the read data from the specified address, unit:: [byte]</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function readDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                              ByRef aDataRead As Byte()) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK

            ' Reads aDataRead.Length bytes from address 0, so the caller has to size the buffer
            ' first. A buffer of Nothing throws when Length is read.
            If Not oConnectedControlboxInfo.Controlbox.Read(aDataRead, 0, aDataRead.Length).IsError Then
                'Return success
            Else
                oTmpError = enCommunicationErrors.ErrorReadFromCB
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Read a certain number of bytes from the dedicated address into a buffer from a specific <see cref="clsConnectedControlboxInfo"/>
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="aDataRead">Reference to the buffer for the read data from the specified address, unit:: [byte]</param>
        ''' <param name="lngAddress">Address of the controlbox which will be read</param>
        ''' <param name="intLength">Number of bytes which will be read</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function readDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                               ByRef aDataRead As Byte(),
                               lngAddress As Long,
                               intLength As Integer) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            If Not oConnectedControlboxInfo.Controlbox.Read(aDataRead, lngAddress, intLength).IsError Then
                'Return success
            Else
                oTmpError = enCommunicationErrors.ErrorReadFromCB
            End If
            Return oTmpError
        End Function

        ''' <summary>
        ''' Read a certain number of bytes from the dedicated address into a buffer from a specific <see cref="clsConnectedControlboxInfo"/>
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="EDataLocation">From where the value is read, to the specified address</param>
        ''' <param name="aDataRead">Reference to the buffer for the read data from the specified address, unit:: [byte]</param>
        ''' <param name="lngAddress">Address of the controlbox which will be read</param>
        ''' <param name="intLength">Number of bytes which will be read</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function readDataFromCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                              ByVal EDataLocation As EDataLocation,
                              ByRef aDataRead As Byte(),
                              lngAddress As Long,
                              intLength As Integer) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            If Not oConnectedControlboxInfo.Controlbox.Read(EDataLocation, aDataRead, lngAddress, intLength).IsError Then
                'Return success
            Else
                oTmpError = enCommunicationErrors.ErrorReadFromCB
            End If
            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes one single byte to a the specified memory location on all connected controlboxes
        ''' </summary>
        ''' <param name="oLocation">Type of memory location to which the data will be written</param>
        ''' <param name="btData">Byte value which will be written to the all connected controlboxes at the specified address</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">Reference to the dictionary which will be filled in case of error on writing to any controlbox. key [clsConnectedControlboxInfo] : clsConnectedControlboxInfo for which an error occured; value [enCommunicationErrors] : error code</param>
        ''' <param name="lstConnectedControlboxInfo">(Optional) connected controlbox and related information for which the action is performed</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function writeDataToCBAllConnectedControlboxList(oLocation As EDataLocation, ByVal btData As Byte, lngAddress As Long,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                              Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            ' The caller's dictionary is always replaced by a new one, so results from an earlier
            ' call are discarded.
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oError As enCommunicationErrors = Me.writeDataToCB(oConnectedControlboxInfo, oLocation, btData, lngAddress)
                ' All boxes are attempted even after a failure. The return value is the error of
                ' the last failing box, and each failing box is added once, so a box listed twice
                ' makes Add throw.
                If oError <> 0 Then
                    oTmpError = oError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oError)
                End If
            Next

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes one single byte to a the specified memory location on a given connected controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="oLocation">Type of memory location to which the data will be written</param>
        ''' <param name="btData">Byte value which will be written to the all connected controlboxes at the specified address</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Private Function writeDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, oLocation As EDataLocation, ByVal btData As Byte, lngAddress As Long) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oLastError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            ' A bound of 0 creates a one-element array holding btData.
            Dim abtTmp As Byte() = New Byte(0) {btData}
            oLastError = oConnectedControlboxInfo.Controlbox.Write(oLocation, abtTmp, lngAddress, 1)
            If oLastError.IsError Then
                oTmpError = enCommunicationErrors.ErrorWriteToCB
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes an array of bytes to a the specified memory location on all connected controlboxes
        ''' </summary>
        ''' <param name="oLocation">Type of memory location to which the data will be written</param>
        ''' <param name="btData">Byte array with values which will be written to the specified address of the all connected controlboxes</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">Reference to the dictionary which will be filled in case of error on writing to any controlbox. key [clsConnectedControlboxInfo] : clsConnectedControlboxInfo for which an error occured; value [enCommunicationErrors] : error code</param>
        ''' <param name="lstConnectedControlboxInfo">(Optional) connected controlbox and related information for which the action is performed</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function writeDataToCBAllConnectedControlboxList(oLocation As EDataLocation, ByVal btData As Byte(), lngAddress As Long,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                              Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oError As enCommunicationErrors = Me.writeDataToCB(oConnectedControlboxInfo, oLocation, btData, lngAddress)
                If oError <> 0 Then
                    oTmpError = oError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oError)
                End If
            Next

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes an array of bytes to a the specified memory location on a given connected controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="oLocation">Type of memory location to which the data will be written</param>
        ''' <param name="btData">Byte array with values which will be written to the specified address of the all connected controlboxes</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Private Function writeDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, oLocation As EDataLocation, ByVal btData As Byte(), lngAddress As Long) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oLastError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            ' The whole array is written. Its length sets the byte count.
            oLastError = oConnectedControlboxInfo.Controlbox.Write(oLocation, btData, lngAddress, btData.Length)
            If oLastError.IsError Then
                oTmpError = enCommunicationErrors.ErrorWriteToCB
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes one single byte to a the specified memory location on all connected controlboxes
        ''' </summary>
        ''' <param name="btData">Byte value which will be written to the all connected controlboxes at the specified address</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">Reference to the dictionary which will be filled in case of error on writing to any controlbox. key [clsConnectedControlboxInfo] : clsConnectedControlboxInfo for which an error occured; value [enCommunicationErrors] : error code</param>
        ''' <param name="lstConnectedControlboxInfo">(Optional) connected controlbox and related information for which the action is performed</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function writeDataToCBAllConnectedControlboxList(ByVal btData As Byte, lngAddress As Long,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                              Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oError As enCommunicationErrors = Me.writeDataToCB(oConnectedControlboxInfo, btData, lngAddress)
                If oError <> 0 Then
                    oTmpError = oError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oError)
                End If
            Next

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes one single byte to a the specified memory location on a given connected controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="btData">Byte value which will be written to the all connected controlboxes at the specified address</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Private Function writeDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal btData As Byte, lngAddress As Long) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oLastError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            Dim abtTmp As Byte() = New Byte(0) {btData}
            oLastError = oConnectedControlboxInfo.Controlbox.Write(abtTmp, lngAddress, 1)
            If oLastError.IsError Then
                oTmpError = enCommunicationErrors.ErrorWriteToCB
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes an array of bytes to a the specified memory location on all connected controlboxes
        ''' </summary>
        ''' <param name="btData">Byte array with values which will be written to the specified address of the all connected controlboxes</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <param name="dictConnectedControlboxInfoWithErrors">Reference to the dictionary which will be filled in case of error on writing to any controlbox. key [clsConnectedControlboxInfo] : clsConnectedControlboxInfo for which an error occured; value [enCommunicationErrors] : error code</param>
        ''' <param name="lstConnectedControlboxInfo">(Optional) connected controlbox and related information for which the action is performed</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function writeDataToCBAllConnectedControlboxList(ByVal btData As Byte(), lngAddress As Long,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                              Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oError As enCommunicationErrors = Me.writeDataToCB(oConnectedControlboxInfo, btData, lngAddress)
                If oError <> 0 Then
                    oTmpError = oError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oError)
                End If
            Next

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes an array of bytes to a the specified memory location on a given connected controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="btData">Byte array with values which will be written to the specified address of the all connected controlboxes</param>
        ''' <param name="lngAddress">Address of the controlbox which will be written</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Private Function writeDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal btData As Byte(), lngAddress As Long) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oLastError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            oLastError = oConnectedControlboxInfo.Controlbox.Write(btData, lngAddress, btData.Length)
            If oLastError.IsError Then
                oTmpError = enCommunicationErrors.ErrorWriteToCB
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Write an array of bytes starting at address 0 of all connected controlboxes, optionally starting a new download session first
        ''' </summary>
        ''' <param name="aDataWrite">Reference to the array of byte to be written to the controlbox, unit:: [byte]</param>
        ''' <param name="bBeginParameterDownload">Defines if the download session is started or continued (e.g. if an error occured)</param>
        ''' <param name="dictConnectedControlboxInfo">Reference to the dictionary which will be filled with writing results for each connected controlbox. key [clsConnectedControlboxInfo] : clsConnectedControlboxInfo for which the action is performed; value [integer] : number of affected / written data bytes or error code &lt; 0</param>
        ''' <param name="lstConnectedControlboxInfo">(Optional) connected controlbox and related information for which the action is performed</param>
        ''' <returns>The number of affected / written data bytes or an error code &lt; 0</returns>
        ''' <remarks>
        ''' An error code &lt; 0 is returned (without error information popup) if the controlboxis not correctly connected
        ''' </remarks>
        Protected Function writeDataToCBAllConnectedControlboxList(ByRef aDataWrite As Byte(),
                                       Optional bBeginParameterDownload As Boolean = True,
                                       Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing,
                                       Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Integer

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim iTmpResult As Integer = 0
            dictConnectedControlboxInfo = New Dictionary(Of clsConnectedControlboxInfo, Integer)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim iBoxResult As Integer = Me.writeDataToCB(oConnectedControlboxInfo, aDataWrite, bBeginParameterDownload)
                dictConnectedControlboxInfo.Add(oConnectedControlboxInfo, iBoxResult)
                ' Keeps the first nonzero result until a negative result arrives. Any negative
                ' result then replaces it, and a later positive result does not. Results 10, 12,
                ' -1, 8 end as -1. Results 0, 5 end as 5.
                If iTmpResult = 0 Or iBoxResult < 0 Then
                    iTmpResult = iBoxResult
                End If
            Next

            Return iTmpResult
        End Function

        ''' <summary>
        '''  Write an array of bytes starting at address 0 of a given connected controlbox, optionally starting a new download session first
        '''  </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="aDataWrite">Reference to the array of byte to be written to the controlbox, unit:: [byte]</param>
        ''' <param name="bBeginParameterDownload">Defines if the download session is started or continued (e.g. if an error occured)</param>
        ''' <returns>The number of affected / written data bytes or an error code &lt; 0</returns>
        ''' <remarks>
        ''' An error code &lt; 0 is returned (without error information popup) if the controlbox is not correctly connected
        ''' </remarks>
        Protected Function writeDataToCB(oConnectedControlboxInfo As clsConnectedControlboxInfo, ByRef aDataWrite As Byte(), Optional bBeginParameterDownload As Boolean = True) As Integer

            Dim oTmpError As Integer = 0

            'declare useful variables
            Dim oPrevLastOCommError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            'Data transfer
            ' send BPD (begin download session) in case of the first connection
            If bBeginParameterDownload Then
                oPrevLastOCommError = oConnectedControlboxInfo.Controlbox.BeginParameterDownload()
            End If

            ' With bBeginParameterDownload False the error still holds NoError, so the write goes
            ' ahead without starting a session.
            If Not oPrevLastOCommError.IsError Then
                'set dynamic element and write parameters 
                oPrevLastOCommError = oConnectedControlboxInfo.Controlbox.Write(aDataWrite, 0, aDataWrite.Length)
            End If

            If oPrevLastOCommError.IsError Then
                ' Every failure, whether in BeginParameterDownload or in the write, is reported as
                ' -1.
                oTmpError = -1
            Else
                ' On success the return value is the count reported by the box, not
                ' aDataWrite.Length.
                oTmpError = oPrevLastOCommError.AffectedDataBytesOrElements
            End If

            Return oTmpError
        End Function

        ''' <summary>
        ''' Commits the written data on every box in the list. It rebuilds LastCommitError from all
        ''' boxes and returns the error of the last failing box.
        ''' </summary>
        Protected Function commitWrittenDataToCB(
            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
            Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            'Delete old data
            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            ' Reset before the loop so flags from a previous commit run do not carry over.
            Me.LastCommitError = 0
            Dim oCommitError As EXCPCommitErrors

            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oErrorResult As enCommunicationErrors = Me.commitWrittenDataToCB(oConnectedControlboxInfo, oCommitError)
                ' Collects the commit flags of every box in one value, so LastCommitError shows
                ' the union of all flags, not the flags of one box.
                Me.LastCommitError = Me.LastCommitError Or oCommitError
                If oErrorResult <> 0 Then
                    oTmpError = oErrorResult
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oErrorResult)
                End If
            Next

            Return oTmpError
        End Function

        ''' <summary>
        ''' Commit process for a specific controlbox
        ''' </summary>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="oCommitError">Detailed error information as value of the enumeration <see cref="EXCPCommitErrors"/></param>
        ''' <param name="bDongle"> optional argument indicates whether the connected controlbox is the one inside the dongle (true) or not(false)(default value)</param>
        ''' <returns>NO_ERROR:0 in case commit was successful, otherwise an appropriate error code</returns>
        ''' <remarks></remarks>
        Protected Function commitWrittenDataToCB(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                                 ByRef oCommitError As EXCPCommitErrors,
                                                 Optional bDongle As Boolean = False) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK

            'declare useful variables
            Dim oPrevLastOCommError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            'Data transfer
            'commit in case of an error
            oPrevLastOCommError = oConnectedControlboxInfo.Controlbox.ParameterCommit(Me.SendS0, oCommitError)
            If Not oPrevLastOCommError.IsError Then
                ' Polls up to 51 times (0 to 50) with a 30 ms pause each time, about 1.5 s in all,
                ' for the box to come back online after the commit. If it never reports online,
                ' the commit still counts as successful here.
                For i As Integer = 0 To C_DONGLEDATA_FILENAME_SIZE
                    If oConnectedControlboxInfo.Controlbox.IsOnline() Then
                        Exit For
                    End If
                    Thread.Sleep(C_DONGLEDATA_DISPLAYEDCBNAME_SIZE)
                Next
            End If

            'Return error check
            If oPrevLastOCommError.IsError Then
                ' For the dongle box every commit failure is reported as ControlBoxNotWritable,
                ' without any detailed analysis.
                If Not bDongle Then
                    ' add special error, for the case that the session has already ended (e.g. due to an unplugged device) but a pending commit should be finished.. 
                    If TypeOf oConnectedControlboxInfo.Controlbox Is ControlBoxXCP Then
                        ' Only XCP boxes whose error carries packet info get a detailed code.
                        ' Every other failure becomes ErrorCommitNotOK.
                        If oPrevLastOCommError.HasInternalPacketInfo AndAlso CType(oPrevLastOCommError.InternalPacketInfo.ErrorCode, EXCPErrorPacketCode) = EXCPErrorPacketCode.CMD_TIMEOUT_E Then
                            oTmpError = enCommunicationErrors.ErrorSessionWasAutoClosed
                        ElseIf oPrevLastOCommError.HasInternalPacketInfo AndAlso CType(oPrevLastOCommError.InternalPacketInfo.ErrorCode, EXCPErrorPacketCode) = EXCPErrorPacketCode.ACCESS_LOCKED_E Then
                            oTmpError = enCommunicationErrors.ErrorAreaLocked
                        ElseIf oPrevLastOCommError.HasInternalPacketInfo AndAlso CType(oPrevLastOCommError.InternalPacketInfo.ErrorCode, EXCPErrorPacketCode) = EXCPErrorPacketCode.COMMAND_SPECIFIC_E Then
                            'Analyze Error in case of command specific error, provide error code depending 
                            Dim iSubErrorCode As UInteger = 0
                            Try
                                ' A missing data packet makes the comparison yield Nothing, which
                                ' the If treats as False. Packets shorter than 4 bytes are also
                                ' skipped, and in both cases the sub error code stays 0.
                                If oPrevLastOCommError.InternalPacketInfo.ErrorCodeDataPacket?.Length >= 4 Then
                                    ' BitConverter reads the first four bytes in the byte order of
                                    ' the host, which is little endian on Windows.
                                    iSubErrorCode = BitConverter.ToUInt32(oPrevLastOCommError.InternalPacketInfo.ErrorCodeDataPacket, 0)
                                End If
                            Catch ex As Exception
                                iSubErrorCode = 0
                            End Try

                            If IsCMDLineMode Then
                                'CMD Line, use full sub error code
                                If iSubErrorCode > 0 Then
                                    ' The full 32-bit sub error code is folded into the return
                                    ' value, so a code of 20 is returned as -2700020. The result
                                    ' does not have to be a named member of enCommunicationErrors.
                                    oTmpError = -2700000 - CLng(iSubErrorCode)
                                Else
                                    oTmpError = enCommunicationErrors.ErrorCommitNotOK
                                End If
                            Else
                                'GUI, use lowest set error flag only
                                Dim iSubErrorCodeFirstByte As enCommunicationErrors = iSubErrorCode And (-iSubErrorCode)
                                ' The flag is folded into the same -2700000 based range as the
                                ' command line path. A code that is not a member of
                                ' enCommunicationErrors falls back to ErrorCommitNotOK below.
                                iSubErrorCodeFirstByte = -2700000 - CLng(iSubErrorCodeFirstByte)
                                If System.Enum.IsDefined(GetType(enCommunicationErrors), iSubErrorCodeFirstByte) Then
                                    oTmpError = iSubErrorCodeFirstByte
                                    ' Reached when no flag was set, because 0 maps to -2700000
                                    ' itself. It is reported as a plain commit failure.
                                    If oTmpError = -2700000 Then
                                        oTmpError = enCommunicationErrors.ErrorCommitNotOK
                                    End If
                                Else
                                    oTmpError = enCommunicationErrors.ErrorCommitNotOK
                                End If
                            End If
                            ' Runs in both command line and GUI mode, with the full sub error code
                            ' rather than the lowest flag only.
                            showCommitErrorDebugInfo(iSubErrorCode)
                        Else
                            oTmpError = enCommunicationErrors.ErrorCommitNotOK
                        End If
                    Else
                        oTmpError = enCommunicationErrors.ErrorCommitNotOK
                    End If
                Else
                    oTmpError = enCommunicationErrors.ControlBoxNotWritable
                End If
            Else
                If (Not bDongle) AndAlso Me.SendS0 Then
                    ' When S0 sending is on, a successful commit returns the result of
                    ' sendS0DefaultAdaptive instead, so a commit that went through can still
                    ' report an error from that step.
                    oTmpError = Me.sendS0DefaultAdaptive(oConnectedControlboxInfo)
                End If
            End If

            Return oTmpError
        End Function


        ''' <summary>
        ''' Shows the commit error details defined with byte-wise meaning
        ''' </summary>
        ''' <param name="uiSubErrorCode">Error code returned by SCM.exe</param>
        ''' <remarks></remarks>
        Private Sub showCommitErrorDebugInfo(uiSubErrorCode As UInteger)
            ' Returns before any message text is built when debug message boxes are turned off.
            If Not Me.ShowDebugMessagebox Then Exit Sub
            Dim sTitle = "Detailed Commit Error Info"
            Dim sbdMsg As New Text.StringBuilder()
            Dim iCount As Integer = 0
            For Each oCommitError As EXCPCommitErrors In System.Enum.GetValues(GetType(EXCPCommitErrors))
                ' A flag counts only when all of its bits are set in the code. The zero member is
                ' skipped because it would match every code.
                If oCommitError <> 0 And ((uiSubErrorCode And oCommitError) = oCommitError) Then
                    sbdMsg.AppendLine("Error flag set: " & oCommitError.ToString())
                    iCount += 1
                End If
            Next

            ' The dialog appears only when two or more flags are set. A code with a single flag
            ' produces no dialog.
            If iCount > 1 Then
                Dim oMessageDialog As New UserControls.MessageDialog(sTitle, sTitle & ":", sbdMsg.ToString(), System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxButtons.OK, UserControls.MessageDialog.UserDefaultButtonEnum.Default)
                oMessageDialog.ShowDialog()
            End If
        End Sub

        ''' <summary>
        ''' Writes the same single parameters to every box, optionally connecting first. It returns
        ''' the error of the last failing box, and each failure is listed per box.
        ''' </summary>
        Protected Function downloadSingleParameterAllConnectedControlboxList(ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                                                        ByVal bCommit As Boolean,
                                                                        ByVal oParameterType As EParameterTypes,
                                                                        ByVal bVerify As Boolean,
                                                                        Optional bSendConnect As Boolean = True,
                                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing,
                                                                        Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If lstConnectedControlboxInfo Is Nothing Then
                lstConnectedControlboxInfo = Me.ConnectedControlboxInfoList
            End If

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                If bSendConnect Then
                    Me.connectControlbox(oConnectedControlboxInfo)
                End If
                ' The True argument marks this write as the first device access for each box.
                Dim oError As enCommunicationErrors = Me.downloadSingleParameter(oConnectedControlboxInfo, lstSingleParameterParameterization, oParameterType, bCommit, bVerify, True)
                If oError <> 0 Then
                    oTmpError = oError
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oError)
                End If
            Next

            Return oTmpError
        End Function

        ''' <summary>
        ''' Writes a single parameter to a specific controlbox and optionally commits it
        ''' </summary>
        ''' <param name="oErrorPacketInfo">Optional argument, allows additional information to be returned which might be important in case of an error (default = empty)</param>
        ''' <param name="oConnectedControlboxInfo">Wrapper with information on the current connected controlbox</param>
        ''' <param name="kvpSingleParameter">Pair of address and data of the single parameter</param>
        ''' <param name="oParameterType">Type of parameter which will be written to the cb</param>
        ''' <param name="bCommit">Define if execute commit is performed (True) or not (False)</param>
        ''' <param name="bFirstDeviceAccess">Indicate if this write command will be executed as first command in the current session</param>
        ''' <returns>an error of enum type <see cref="enCommunicationErrors"/> in case of an error or 'enCommunicationErrors.OK' if not errors occured</returns>
        ''' <remarks></remarks>
        Protected Function downloadSingleParameter(ByRef oErrorPacketInfo As SPacketInfo, ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, ByVal kvpSingleParameter As KeyValuePair(Of Integer, Byte()), ByVal oParameterType As EParameterTypes, ByVal bCommit As Boolean, ByVal bFirstDeviceAccess As Boolean) As enCommunicationErrors

            Dim oTmpError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oLastCBCommError As SCommunicationError = New SCommunicationError(ECommunicationError.NoError)

            ' Each call works on a copy, so reversing it never changes the caller's array. This
            ' matters because the same array is used again for the next box in the list.
            Dim abtData As Byte() = kvpSingleParameter.Value.Clone
            ' Callers supply the value in host byte order. Only big endian boxes on a little
            ' endian host get it reversed: 0x01, 0x02 is sent as 0x02, 0x01.
            If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.BigEndian AndAlso System.BitConverter.IsLittleEndian Then
                Array.Reverse(abtData)
            End If
            oLastCBCommError = oConnectedControlboxInfo.Controlbox.Write(oParameterType, kvpSingleParameter.Key, abtData, bFirstDeviceAccess)

            ' The packet info is returned whenever the write produced one, even when the write
            ' succeeded.
            If oLastCBCommError.HasInternalPacketInfo Then
                oErrorPacketInfo = oLastCBCommError.InternalPacketInfo
            End If
            ' A failed write returns before any commit is attempted, so a commit only ever follows
            ' a successful write.
            If oLastCBCommError.IsError Then
                oTmpError = enCommunicationErrors.ErrorWriteToCB
                Return oTmpError
            Else
                'Execute commit if not error occured and wanted
                If bCommit Then
                    If oTmpError = 0 Then
                        ' The commit result replaces Success, so with bCommit set the caller sees
                        ' the commit error rather than the write result.
                        oTmpError = Me.commitSingleParameter(oConnectedControlboxInfo, oParameterType)
                        'Get Error Packet Details
                        If oLastCBCommError.HasInternalPacketInfo Then
                            oErrorPacketInfo = oLastCBCommError.InternalPacketInfo
                        End If
                    End If
                End If

                Return oTmpError
            End If
        End Function

#End Region 'Region " Methods "

    End Class 'clsCommunicationBaseHandler

End Namespace
