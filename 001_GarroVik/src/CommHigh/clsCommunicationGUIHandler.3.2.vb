Imports Garrovik.CommLow
Imports Garrovik.ObjectData
Imports Garrovik.Tools
Namespace CommHigh
Partial Public Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

    ' '''
    ' ''' Adaptive image communication commands
    ' '''
#Region "adaptive image"

    ''' <summary>
    ''' downloads the adaptive image inside the Controlbox and verifies it
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="lstConnectedControlboxInfo">list of Controlboxes which will be processed</param>
    ''' <param name="aDataWrite">data to be written</param>
    ''' <param name="bSendConnect">do you want a global connect before this method is calling
    ''' to start a new session with the Controlboxes</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>specifies the kind occured fault, it is combination of bit values occured fault
    ''' between boxes , use "enCommunicationErrors" enumertor to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function downloadVerifyAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                ByVal lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), _
                                                ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, _
                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' Runs download and verify for the boxes in lstConnectedControlboxInfo as one locked
        ' operation. The result combines fault bits from all boxes, so 0 means no bit is set for
        ' any box. A nonzero value does not identify the box;
        ' dictConnectedControlboxInfoWithErrors does. This wrapper only forwards that dictionary
        ' and never reads or creates it.
        Dim dwReturnValue As enCommunicationErrors = 0

        ' Monitoring is paused before the lock is taken. It is therefore already held off while
        ' this call waits for another caller to release padlock, and it stays paused for the whole
        ' transfer.
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' This call leaves out the enCCThreadHandling argument, so overload resolution binds
            ' it to the overload that does the device work and not back to this wrapper. Passing
            ' oCCThreadHandling here would make the method call itself without end. Every wrapper
            ' in this class depends on that difference in arguments.
            dwReturnValue = downloadVerifyAdaptiveImage(lstConnectedControlboxInfo, _
                                                        aDataWrite, bSendConnect, _
                                                        dictConnectedControlboxInfoWithErrors)
        End SyncLock

        ' The resume comes after End SyncLock, so the lock is released before monitoring restarts
        ' and the alive check runs outside the critical section. The state is always Check4Alive,
        ' whether the transfer succeeded or failed, so the boxes are checked again after every
        ' operation.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        ' The result is captured before the resume and returned unchanged. The outcome of the
        ' alive check never changes it.
        Return dwReturnValue
    End Function

    ''' <summary>
    ''' write adaptive data of all connected Controlboxes inside the list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">the data to write</param>
    ''' <param name="bBeginParameterDownload">is this all about a paramter download?</param>
    ''' <returns>if successful, the number of bytes written, otherwise a negative value denoting the kind of error
    ''' enumertor <seealso cref="enCommunicatioErrors" /> to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function writeAdaptiveDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                          ByVal aDataWrite() As Byte, _
                                          Optional ByVal bBeginParameterDownload As Boolean = True) As Integer

        ' The return type is Integer, not the enum. Success gives the number of bytes written and
        ' failure gives a negative value, so callers must check the sign before treating the
        ' result as a length. bBeginParameterDownload defaults to True, so leaving it out treats
        ' the write as a parameter download.
        Dim dwBytesWritten As Integer = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesWritten = writeAdaptiveDataToCB(aDataWrite, bBeginParameterDownload)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwBytesWritten
    End Function

    ''' <summary>
    ''' write adaptive data of all connected Controlboxes inside the list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">the data to write</param>
    ''' <param name="bBeginParameterDownload">is this all about a paramter download?</param>
    ''' <param name="dictConnectedControlboxInfo"></param>
    ''' <returns>if successful -> a dictionary which contains Controlbox information and its written
    ''' bytes inside the controlbox, otherwise nothing</returns>
    ''' <remarks></remarks>
    Public Function writeAdaptiveDataToCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                    ByVal aDataWrite() As Byte, _
                                                                    Optional ByVal bBeginParameterDownload As Boolean = True, _
                                                                    Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        ' Two results come back. i is the single overall Integer, with the same sign rule as
        ' writeAdaptiveDataToCB. dictConnectedControlboxInfo carries the byte count written to
        ' each box. Both come from the inner call; this wrapper only passes them through.
        Dim i As Integer = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            i = writeAdaptiveDataToCBAllConnectedControlboxList(aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return i

    End Function

    ''' <summary>
    ''' write adapitve data of all connected Cotrolboxes inside the given list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="lstConnectedControlboxInfo">list of Controlboxes to be written the
    ''' data on</param>
    ''' <param name="aDataWrite">reference to the data to be written</param>
    ''' <param name="bBeginParameterDownload">determines if this an parameter download or not</param>
    ''' <param name="dictConnectedControlboxInfo">dictory which contains written data of boxes</param>
    ''' <returns>if successful, the number of bytes written, otherwise a negative value denoting the kind of error
    ''' enumertor <seealso cref="enCommunicationErrors" /> to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function writeAdaptiveDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                          ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                          ByRef aDataWrite() As Byte, _
                                          Optional ByVal bBeginParameterDownload As Boolean = True, _
                                          Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        ' aDataWrite is ByRef here, unlike in the overload without a list, so if the inner call
        ' reassigns the array the caller's variable sees the new array. The list parameter is the
        ' only thing that separates this overload from the one above at the call site.
        Dim i As Integer = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            i = writeAdaptiveDataToCB(lstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return i

    End Function

    ''' <summary>
    ''' sets the new adaptive image inside the connected Controlboxes present inside the list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function commitWrittenAdaptiveDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                  Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' dwBytesWritten is typed as the error enum but holds whatever number the inner call
        ' returns. Visual Basic enums accept any value of their underlying type, so a count that
        ' matches no named member passes through unchanged. Test the sign before comparing it with
        ' enum members.
        Dim dwBytesWritten As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesWritten = commitWrittenAdaptiveDataToCB(dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwBytesWritten
    End Function

    ''' <summary>
    ''' sets the new OP image inside the given Controlboxes by calling the related method
    ''' <seealso cref="commitWrittenAdaptiveDataToCB" /> by usage of low layer calling method
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="lstConnectedControlboxInfo">list of Controlboxes targeted to commit
    ''' the new OP image</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function commitWrittenAdaptiveDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                  ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                  Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' Same locked sequence as the commit overload without a list, but limited to the boxes in
        ' lstConnectedControlboxInfo. Boxes that fail, or that have no serial number, are reported
        ' as keys in dictConnectedControlboxInfoWithErrors and not through the return value.
        Dim dwBytesWritten As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesWritten = commitWrittenAdaptiveDataToCB(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwBytesWritten
    End Function

#Region "Download image to special controlbox"

    ''' <summary>
    ''' uploads the adaptive image of the Controlbox
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="intEPROMImageSize">size of EEPROM image to be read out the Controlbox</param>
    ''' <returns>if successfull, the number of bytes read, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function uploadAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                      ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        ' Three overloads share this name and differ only in argument types: an Integer alone, a
        ' box plus an Integer, or a ByRef dictionary plus an Integer. Changing a parameter type
        ' can silently redirect existing callers to another overload. intEPROMImageSize is
        ' forwarded without a check, so any bound on it is left to the inner call.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = uploadAdaptiveImage(intEPROMImageSize)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

    ''' <summary>
    ''' uploads the adaptive image of the special Controlbox
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="oConnectedControlboxInfo">Controlbox which should be processed</param>
    ''' <param name="intEPROMImageSize">size of EEPROM image to be read out the Controlbox</param>
    ''' <returns>if successfull, the number of bytes read, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function uploadAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                      ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                      ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        ' Handles a single box given by oConnectedControlboxInfo. No dictionary is involved, so
        ' the only outcome the caller sees is the returned status or byte count.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = uploadAdaptiveImage(oConnectedControlboxInfo, intEPROMImageSize)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

    ''' <summary>
    ''' write image inside given Controlboxes
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="dictDataRead">returns dictionary of Controlboxes and its read out data</param>
    ''' <param name="intEPROMImageSize">size of EEPROM image to be read out the Controlboxes</param>
    ''' <param name="bSendConnect">do you want a global connect before this method is calling
    ''' to start a new session with the Controlboxes</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks>if the non existing key is passed to "dictDataRead" then there is no need for return
    ''' value and this procedure will return "0"</remarks>
    Public Function uploadAdaptiveImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                               ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                               ByVal intEPROMImageSize As Integer, _
                                               Optional ByVal bSendConnect As Boolean = True, _
                                               Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' dictDataRead is ByRef, so the inner call can hand back a different dictionary from the
        ' one passed in; callers should read the variable after the call and not keep an earlier
        ' reference. Per the remarks, a key that matches no box yields no data, and the result is
        ' 0.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            ' The two dictionaries are forwarded through this wrapper's own ByRef parameters. If
            ' the inner overload also takes them ByRef, any reassignment it makes reaches the
            ' caller's variables.
            dwReturnValue = uploadAdaptiveImageAllConnectedControlboxList(dictDataRead, intEPROMImageSize, bSendConnect, _
                                                dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwReturnValue
    End Function


    ''' <summary>
    ''' uploads a new adaptive image inside the list Controlboxes
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="dictDataRead">returns dictionary of Controlboxes and its read out data</param>
    ''' <param name="intEPROMImageSize">size of EEPROM image to be read out the Controlboxes</param>
    ''' <param name="bSendConnect">do you want a global connect before this method is calling
    ''' to start a new session with the Controlboxes</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successful, it returns "0" otherwise, if a third party component is returning a negative number like
    ''' the calling "enquireRunningControlboxInfo" component and etc., it passes it to upper layer</returns>
    ''' <remarks></remarks>
    Public Function uploadAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                           ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                           ByVal intEPROMImageSize As Integer, _
                                           Optional ByVal bSendConnect As Boolean = True, _
                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' On success the result is 0, not a byte count. A negative value from a lower call such as
        ' enquireRunningControlboxInfo is passed up unchanged, so the sign is the only safe test.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = uploadAdaptiveImage(dictDataRead, intEPROMImageSize, bSendConnect, _
                                                dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwReturnValue
    End Function

#End Region

#Region "Read out adaptive data from all connected Controlboxes inside the list"

    ''' <summary>
    ''' read the adaptive data VS1000 of all connected Controlboxes inside the list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataRead">the data to read</param>
    ''' <returns>if successfull, the number of bytes read, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function readAdaptiveDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                            ByRef aDataRead() As Byte) As enCommunicationErrors

        ' aDataRead is ByRef, so the bytes read arrive in the caller's variable, which may point
        ' to a new array after the call. The return value is the byte count or a negative fault.
        Dim dwBytesRead As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesRead = readAdaptiveDataFromCB(aDataRead)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwBytesRead
    End Function

    ' '' <summary>
    ' '' read the adpative value of all connected Controlboxes inside the list calls the kind read with
    ' '' validation lastly read adaptive data by
    ' '' calling "readAdaptiveDataFromCB" third paty componnet writes acquired data inside the dictonary
    ' '' "dictDataRead" using "clsConnectedControlboxInfo" object and its related read data
    ' '' </summary>
    ' '' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ' '' <param name="aDataReadPrototype">the data validation must be used in case of read
    ' '' with validation is decided to be used</param>
    ' '' <param name="dictDataRead">returns dictionary of Controlboxes and its read out data</param>
    ' '' <returns>if successfull, the number of bytes read, otherwise a negative value denoting the kind
    ' '' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    Public Function readAdaptiveDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                           ByVal aDataReadPrototype() As Byte, _
                                           ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' aDataReadPrototype is the reference for a read with validation. Data read per box goes
        ' into dictDataRead, and boxes that could not be processed go into
        ' dictConnectedControlboxInfoWithErrors, so the caller has to check both dictionaries.
        Dim dwBytesRead As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock

            dwBytesRead = readAdaptiveDataFromCB(aDataReadPrototype, dictDataRead, _
                                              dictConnectedControlboxInfoWithErrors)

        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwBytesRead
    End Function

    ''' <summary>
    ''' read the adaptive data VS1000 of connected Controlboxes inside the internal
    ''' hash table data structure
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="dictDataRead">returns data of connected Controlboxes uniquly specified with serial
    ''' number and channel number and its related read data</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successfull, the number of bytes read, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function readAdaptiveDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                           ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' No list is passed; the boxes come from the handler's internal table. Each entry in
        ' dictDataRead is keyed by a box identified by serial number and channel number.
        Dim dwBytesRead As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesRead = readAdaptiveDataFromCB(dictDataRead, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwBytesRead
    End Function

#End Region

#Region "Verify adaptive data of all connected controlboxes inside the list"

    ''' <summary>
    ''' verifies the new adaptive image inside the Controlbox and if verification is successful
    ''' commtes the image to eprom
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataVerify">the data to be verified</param>
    ''' <param name="bCommit">determines if the written adaptive image shall be commited inside
    ''' the eeprom after the successfull verification process</param>
    ''' <returns>if successful, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function verifyAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByVal aDataVerify() As Byte, _
                                       Optional ByVal bCommit As Boolean = False) As enCommunicationErrors
        ' bCommit defaults to False, so a call without it only verifies and leaves the eeprom
        ' unchanged. The commit happens only after a successful verification.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = verifyAdaptiveImage(aDataVerify, bCommit)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwReturnValue
    End Function

    ''' <summary>
    ''' verifies the adaptive image of connected Controlboxes inside the list and if verification
    ''' is successful, commtes them to eeprom
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataVerify">the data to verified</param>
    ''' <param name="bCommit">determines if the written adaptive image shall be commited inside
    ''' the eeprom after the successfull verification process</param>
    ''' <param name="bSendConnect">After initiating new CAN objects, this method calls "broadcastConnenct"
    ''' by default, but this can be avoided by setting this parameter to "False".
    ''' <seealso cref="_can.broadcastConnenct" />.broadcastConnenct will binds the new initiated communication
    ''' objects to the network and starts the new session.</param>    
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successful, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function verifyAdaptiveImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal aDataVerify() As Byte, _
                                        Optional ByVal bCommit As Boolean = False, _
                                        Optional ByVal bSendConnect As Boolean = True, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' bSendConnect defaults to True, which sends a broadcast connect that starts a new session
        ' with the boxes before verifying. Pass False only when the boxes are already in a
        ' session. bCommit defaults to False here as well.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = verifyAdaptiveImageAllConnectedControlboxList(aDataVerify, bCommit, _
                                                                          bSendConnect, _
                                                                          dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwReturnValue
    End Function

    ''' <summary>
    ''' verifies the adaptive image of connected Controlboxes and if verification
    ''' is successful, commtes them to the eeprom
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="lstConnectedControlboxInfo">list of connected Controllbboxes</param>
    ''' <param name="aDataVerify">the data to verified</param>
    ''' <param name="bCommit">determines if the written adaptive image shall be commited inside
    ''' the eeprom after the successfull verification process</param>
    ''' <param name="bSendConnect">After initiating new CAN objects, this method calls "broadcastConnenct"
    ''' by default, but this can be avoided by setting this parameter to "False".
    ''' <seealso cref="_can.broadcastConnenct" />.broadcastConnenct will binds the new initiated communication
    ''' objects to the network and starts the new session.</param>    
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successful, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function verifyAdaptiveImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                        ByVal aDataVerify() As Byte, _
                                        Optional ByVal bCommit As Boolean = False, _
                                        Optional ByVal bSendConnect As Boolean = True, _
                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Same as the overload without a list, but limited to the boxes in
        ' lstConnectedControlboxInfo. The list is the only argument that separates the two at the
        ' call site.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = verifyAdaptiveImage(lstConnectedControlboxInfo, aDataVerify, _
                                                bCommit, _
                                                bSendConnect, _
                                                dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwReturnValue
    End Function

#End Region

#End Region

#Region "factory image"

    ''' <summary>
    ''' downloads the factory image inside the Controlbox and verifies it
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">data to be written</param>
    ''' <returns>specifies the kind occured fault, it is combination of bit values occured fault
    ''' between boxes , use "enCommunicationErrors" enumertor to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function downloadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                            ByVal aDataWrite() As Byte) As enCommunicationErrors
        ' This is the only factory download here without an error dictionary. The caller gets only
        ' the combined fault bits and cannot tell from them which box failed.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = downloadFactoryImage(aDataWrite)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function


    ''' <summary>
    ''' downloads the factory image inside the Controlbox and verifyites it
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="oConnectedControlboxInfo">Cotnrolbox which should be processed</param>
    ''' <param name="aDataWrite">data to be written</param>
    ''' <param name="bCommit">determines if the written factory image shall be commited inside
    ''' the eeprom after the successfull verification process</param>
    ''' <returns>specifies the kind occured fault, it is combination of bit values occured fault
    ''' between boxes , use "enCommunicationErrors" enumertor to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function downloadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                         ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                         ByVal aDataWrite() As Byte, _
                                         ByVal bCommit As Boolean, _
                                         ByVal bBeginParameterDownload As Boolean) As enCommunicationErrors
        ' bCommit and bBeginParameterDownload are required here, unlike the optional flags on the
        ' other overloads, so every caller must choose both. Only the box given by
        ' oConnectedControlboxInfo is processed.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = downloadFactoryImage(oConnectedControlboxInfo, aDataWrite, bCommit, _
                                                 bBeginParameterDownload)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

    ''' <summary>
    ''' write factory data to the targeted Controlbox
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">data to be written</param>
    ''' <param name="bSendConnect">do you want a global connect before this method is calling
    ''' to start a new session with the Controlboxes</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>specifies the kind occured fault, it is combination of bit values occured fault
    ''' between boxes , use "enCommunicationErrors" enumertor to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function downloadFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                  ByVal aDataWrite() As Byte, _
                                            Optional ByVal bSendConnect As Boolean = True, _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' bSendConnect defaults to True, so a new session is opened before writing. The result
        ' combines fault bits from all boxes, and dictConnectedControlboxInfoWithErrors identifies
        ' the failing boxes.
        Dim dwReturnValue As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = downloadFactoryImageAllConnectedControlboxList(aDataWrite, bSendConnect, _
                                                               dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

    ''' <summary>
    ''' downloads the factory image inside the given Controlboxes and verifies it
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="lstConnectedControlboxInfo">list of Controlboxes which will
    ''' be processed</param>
    ''' <param name="aDataWrite">data to be written</param>
    ''' <param name="bSendConnect">do you want a global connect before this method is calling
    ''' to start a new session with the Controlboxes</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>specifies the kind occured fault, it is combination of bit values occured fault
    ''' between boxes , use "enCommunicationErrors" enumertor to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function downloadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                              ByVal lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), _
                                              ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, _
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Same as downloadFactoryImageAllConnectedControlboxList, but limited to the boxes in
        ' lstConnectedControlboxInfo.
        Dim dwReturnValue As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = downloadFactoryImage(lstConnectedControlboxInfo, _
                                                  aDataWrite, bSendConnect, _
                                                  dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

    ''' <summary>
    ''' downloads the factory image inside the Controlbox and verifyites it
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">data to be written</param>
    ''' <param name="bSendConnect">do you want a global connect before this method is calling
    ''' to start a new session with the Controlboxes</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>specifies the kind occured fault, it is combination of bit values occured fault
    ''' between boxes , use "enCommunicationErrors" enumertor to specify the kind of error</returns>
    ''' <remarks></remarks>
    Public Function downloadVerifyFactoryImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                        ByVal aDataWrite() As Byte, _
                                            Optional ByVal bSendConnect As Boolean = True, _
                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        ' Download and verify over all connected boxes in one locked operation. The result and the
        ' error dictionary follow the same rules as the other factory downloads.
        Dim dwReturnValue As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = downloadVerifyFactoryImageAllConnectedControlboxList(aDataWrite, bSendConnect, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function


    ''' <summary>
    ''' Pauses monitoring, downloads and verifies the factory image on the boxes in
    ''' lstConnectedControlboxInfo under padlock, then resumes with an alive check. bSendConnect
    ''' defaults to True. The result combines fault bits from all boxes, and failing boxes or boxes
    ''' without a serial number are reported as keys in dictConnectedControlboxInfoWithErrors.
    ''' </summary>
    Public Function downloadVerifyFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                             ByVal lstConnectedControlboxInfo As System.Collections.Generic.List(Of clsConnectedControlboxInfo), _
                                             ByVal aDataWrite() As Byte, Optional ByVal bSendConnect As Boolean = True, _
                                             Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
        Dim dwReturnValue As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = downloadVerifyFactoryImage(lstConnectedControlboxInfo, aDataWrite, _
                                                       bSendConnect, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

    ''' <summary>
    ''' write factory data inside all connected Controlboxes which are listed inside
    ''' the related list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">the data to be written</param>
    ''' <param name="bBeginParameterDownload"> determines if this an parameter download or not</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function writeFactoryDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                            ByVal aDataWrite() As Byte, _
                                            Optional ByVal bBeginParameterDownload As Boolean = True) As Integer

        ' Returns Integer. Success gives the byte count written and failure gives a negative
        ' value. bBeginParameterDownload defaults to True.
        Dim i As Integer = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            i = writeFactoryDataToCB(aDataWrite, bBeginParameterDownload)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return i
    End Function

    ''' <summary>
    ''' write the OP data of all connected Controlboxes inside the list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">the data to be written</param>
    ''' <param name="bBeginParameterDownload">determines if this an parameter download or not</param>
    ''' <param name="dictConnectedControlboxInfo">List of Controlboxes used by the communication
    ''' componnet to set a data on them</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function writeFactoryDataToCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                   ByRef aDataWrite() As Byte, _
                                                                   Optional ByVal bBeginParameterDownload As Boolean = True, _
                                                                   Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        ' aDataWrite is ByRef, so a reassignment by the inner call reaches the caller. Per-box
        ' written byte counts come back in dictConnectedControlboxInfo, separate from the overall
        ' Integer result.
        Dim i As Integer = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            i = writeFactoryDataToCBAllConnectedControlboxList(aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return i
    End Function

    ''' <summary>
    ''' write the OP data of all connected Controlboxes inside the list
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="aDataWrite">the data to be written</param>
    ''' <param name="bBeginParameterDownload">determines if this an parameter download or not</param>
    ''' <param name="dictConnectedControlboxInfo">List of Controlboxes used by the communication
    ''' componnet to set a data on them</param>
    ''' <param name="lstConnectedControlboxInfo">specifies a list of Controlboxes</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function writeFactoryDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                          ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                          ByRef aDataWrite() As Byte, _
                                          Optional ByVal bBeginParameterDownload As Boolean = True, _
                                          Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
        ' Same as writeFactoryDataToCBAllConnectedControlboxList, but limited to the boxes in
        ' lstConnectedControlboxInfo.
        Dim i As Integer = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            i = writeFactoryDataToCB(lstConnectedControlboxInfo, aDataWrite, bBeginParameterDownload, dictConnectedControlboxInfo)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return i
    End Function

    ''' <summary>
    ''' Commits the written factory data to the connected Controlboxes
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function commitWrittenFactoryDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                 Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' Commits the factory data to the connected boxes. Failing boxes and boxes without a
        ' serial number are reported as keys in dictConnectedControlboxInfoWithErrors, and the
        ' variable carries the status or byte count from the inner call.
        Dim dwBytesWritten As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesWritten = commitWrittenFactoryDataToCB(dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
        Return dwBytesWritten
    End Function


    ''' <summary>
    ''' sets the new OP image inside the given Controlboxes by calling the related method
    ''' <seealso cref="commitWrittenFactoryDataToCB" /> by usage of low layer calling method
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="lstConnectedControlboxInfo">list of Controlboxes targeted to commit
    ''' the new OP image</param>
    ''' <param name="dictConnectedControlboxInfoWithErrors">Returns a dictionary, contains only two
    ''' types of data: 1)Controlboxes which couldn`t be processed due to a failure -> they are
    ''' contained as key values in this dictionary.
    ''' 2)Controlboxes which couldn`t be processed due to absence of the serial number ->  they are
    ''' contained as key values in this dictionary</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function commitWrittenFactoryDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                  ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                  Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

        ' Same commit as the overload without a list, but limited to the boxes in
        ' lstConnectedControlboxInfo.
        Dim dwBytesWritten As enCommunicationErrors = 0

        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwBytesWritten = commitWrittenFactoryDataToCB(lstConnectedControlboxInfo, dictConnectedControlboxInfoWithErrors)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwBytesWritten
    End Function

    ''' <summary>
    ''' uploads the factory image of the Controlbox
    ''' </summary>
    ''' <param name="oCCThreadHandling">determines the kind of CC thread handling</param>
    ''' <param name="intEPROMImageSize">size of EEPROM image to be read out the Controlboxes</param>
    ''' <returns>if successfull, the number of bytes written, otherwise a negative value denoting the kind
    ''' of the occuered fault<seealso cref="enCommunicationErros" /></returns>
    ''' <remarks></remarks>
    Public Function uploadFactoryImage(ByVal oCCThreadHandling As enCCThreadHandling, _
                                        ByVal intEPROMImageSize As Integer) As enCommunicationErrors
        ' This call has no output parameter, so only the status or byte count comes back through
        ' it. intEPROMImageSize is forwarded without a check.
        Dim dwReturnValue As enCommunicationErrors = 0
        pauseCCThreadIfNecessary(oCCThreadHandling)

        SyncLock padlock
            dwReturnValue = uploadFactoryImage(intEPROMImageSize)
        End SyncLock

        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

        Return dwReturnValue
    End Function

#End Region

End Class
End Namespace
