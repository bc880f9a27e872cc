' Implements the single-parameter and ID-data exchange that the communication handler runs against
' connected control boxes. Parameters are uploaded into lists of (ID, bytes) pairs, and those
' lists are downloaded again with optional read-back verification and commit; verification and
' commit also exist as separate steps. Each per-box method has an AllConnectedControlboxList
' wrapper that runs it over ConnectedControlboxInfoList or a supplied list and collects per-box
' failures. ID data is read through readIDDataLowLevel into a buffer built by the box's
' CBIDInfoParser, then returned raw or formatted by a clsCBIDData element. A bFirstDeviceAccess
' flag is True for the first device access of each sequence and False for the rest, and it is
' reset whenever a new pass begins.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading.Tasks

Imports GarroVik.Communication
Imports GarroVik.GarroVikHelper.clsGarroVikHelper
Imports GarroVik.GarroVikHelper.clsGarroVikHelper.CBCommunicationActivity
Imports GarroVik.GarroVikToCommToGarroVikHelper
Imports GarroVik.Tools.Utilities.clsConvert
Imports GarroVik.Communication.XCP.XCPConverter
Imports GarroVik.Communication.Base.CB.ControlBoxXCP
Imports GarroVik.CBConfigDataElement
Imports GarroVik.CBError.clsCBErrorProvider
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.CBCommunicationDataElement.clsCBCommunicationSharedEnums
Imports GarroVik.CoreStructures.clsEventPublisher
Imports GarroVik.DatabaseObjects.clsDatabaseObjectEnums
Imports GarroVik.DatabaseObjects.clsDatabaseObjectTypesEnums
Imports GarroVik.DatabaseObjects.clsCB.CBBitMasks.CB_LowEnergyFlags
Imports GarroVik.DatabaseObjects.clsCB.CBBitMasks

Imports GarroVik.Communication.Base.CB.DataTypes.Extensions

Imports GarroVik.Resources.MLRessources
Imports GarroVik.Room.clsRoomEnums


#End Region

Namespace CommHigh

    Partial Public MustInherit Class clsCommunicationBaseHandler
        Implements IDisposable

#Region "Class"

#Region "Constructors"

#End Region

#Region "Destructors"

    #End Region

#End Region

#Region "Static"

#End Region

#Region "Constants"

#Region "Private"

#End Region

#Region "Protected"

#End Region

#Region "Public"

#End Region

#End Region

#Region "Attributes"

#Region "Private"

#End Region

#Region "Protected"


#End Region

#Region "Public"

#End Region

#End Region

#Region "Properties"

#Region "Private"

#End Region

#Region "Protected"

#End Region

#Region "Public"

#Region "Interface"

#End Region

#End Region

#End Region

#Region "Methods"

        '----------------------------------------------------------------
        ' needs write and read to do single parameter, so we can not place it int other class, because ther is no base to define read 
        ' alternative would be abstract functions and then we would need them in every derivation !
        Protected Function downloadSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                   ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), _
                                                   ByVal oParameterType As EParameterTypes, _
                                                   ByVal bCommit As Boolean, _
                                                   ByVal bVerify As Boolean, _
                                                    Optional bBreakOnError As Boolean = True) As enCommunicationErrors

            ' Writes each (ID, bytes) pair to the box. Depending on the box's
            ' SingleParameterParameterization mode, it verifies inside the loop or in a second
            ' pass after the commit. The return value holds the most recent failure code, because
            ' a later success never resets it to OK. With an empty list, the loop is skipped and
            ' the result stays OK.
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK
            ' Placeholder result that each Write or Read call overwrites; with an empty list it is
            ' never replaced.
            Dim oSingleParameterResult As New SCommunicationError(ECommunicationError.None,
                                                                  "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                                  "downloadSingleParameter" _
                                                                  , 8251)
            ' if we do not commit, so final parameterization is send and we do not have to read
            Dim bFirstDeviceAccess As Boolean = True

            ' Each entry's value is in the byte order that uploadSingleParameter produces, so a
            ' list read from one box can be written back unchanged.
            For Each oParameterization As KeyValuePair(Of Integer, Byte()) In lstSingleParameterParameterization
                ' Works on a copy so the reversal below leaves the caller's list untouched; the
                ' later comparisons still use the untouched Value.Length.
                Dim aWriteSingleParameter As Byte() = CType(oParameterization.Value.Clone(), Byte())
                ' The swap happens only when both the box and the host are little-endian; in every
                ' other combination the bytes go out as stored, e.g. {1,2,3,4} is sent as
                ' {4,3,2,1} only in the little/little case.
                If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.Little AndAlso BitConverter.IsLittleEndian Then
                    Array.Reverse(aWriteSingleParameter)
                End If

                ' Only the very first write of the sequence passes True; every later write and
                ' read passes False.
                oSingleParameterResult = oConnectedControlboxInfo.Controlbox.Write(oParameterType, _
                                                                                  oParameterization.Key, _
                                                                                  aWriteSingleParameter, _
                                                                                  bFirstDeviceAccess)
                If oSingleParameterResult.IsError Then
                    oResultError = enCommunicationErrors.FailedWrite
                    ' Without bBreakOnError the loop keeps writing, and the verify step below
                    ' still runs for the entry whose write failed.
                    If bBreakOnError Then Exit For
                End If
                ' Cleared after the first entry whatever its outcome, so the in-loop read of that
                ' same entry already passes False.
                bFirstDeviceAccess = False

                ' Read-back inside the loop applies only to the TransferFinalParameter mode; the
                ' Direct mode is checked after the commit further down, and any other mode is not
                ' read back at all.
                If bVerify Then
                    ' if we commit we do not have to verify the performed writing
                    ' because the cb is doing some adjustments while writing
                    ' the cb can be run in single parameter verification
                    ' This is not possible for the lora cbs
                    ' If we want to verify LORA cbs we have to verify complete at the end of write and commit
                    If oConnectedControlboxInfo.CBVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.TransferFinalParameter Then
                        ' Empty buffer handed to Read by reference, with the written value's
                        ' length as the requested length.
                        Dim aReadSingleParameter As Byte() = {}
                        oSingleParameterResult = oConnectedControlboxInfo.Controlbox.Read(oParameterType, _
                                                                                          oParameterization.Key, _
                                                                                          aReadSingleParameter, _
                                                                                          oParameterization.Value.Length, _
                                                                                          bFirstDeviceAccess)
                        ' On a read failure the comparison is skipped; without bBreakOnError the
                        ' loop continues with the next entry, and with it the loop ends.
                        If oSingleParameterResult.IsError Then
                            oResultError = enCommunicationErrors.FailedRead
                            If Not bBreakOnError Then Continue For
                            Exit For
                        Else
                            ' Compares the reordered copy that was sent against the raw read-back,
                            ' so both sides are in the box's byte order.
                            If Not compareArraysEqual(aWriteSingleParameter, aReadSingleParameter) Then
                                oResultError = enCommunicationErrors.InvalidDeviceValue
                                If bBreakOnError Then Exit For
                            End If
                        End If
                    End If ' not needed for DirectWrite

                End If 'verify

            Next

            ' Commit runs when the whole loop succeeded, or when bBreakOnError is set and the list
            ' has more than one entry. For example, with bCommit and bBreakOnError set and 3
            ' entries where the second write fails, the loop exits with FailedWrite, the commit
            ' still runs, and its result becomes the return value. A single failing entry does not
            ' commit here.
            If bCommit AndAlso ((bBreakOnError And lstSingleParameterParameterization.Count > 1) Or oResultError = enCommunicationErrors.OK) Then
                ' When this branch is taken, the commit outcome replaces whatever the loop
                ' recorded.
                oResultError = commitSingleParameter(oConnectedControlboxInfo, oParameterType)
                ' commit is needed for SolarPack for each set of parameter values
            ElseIf oConnectedControlboxInfo.CBVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.Direct Then
                ' For the Direct mode without bCommit, a successful loop is still committed
                ' whenever verification was requested, so the post-commit read-back below sees the
                ' new values.
                If oResultError = enCommunicationErrors.OK AndAlso (bCommit Or bVerify) Then
                    ' even if commit only without verify is selected we have to commit for direct write parameterization after each single verification
                    oResultError = commitSingleParameter(oConnectedControlboxInfo, oParameterType)
                End If
            End If
            ' if parameterization was done successfully but commit failed, we do not want to verify 
            ' because it is too late to verify an inwork parameterization
            If bVerify AndAlso oResultError = enCommunicationErrors.OK Then
                ' for SolarPack we do complete verification after die commit
                If oConnectedControlboxInfo.CBVersionInfo.SingleParameterParameterization = ESingleParameterParameterizations.Direct Then
                    ' The post-commit pass is a new access sequence, so its first read again
                    ' passes True.
                    bFirstDeviceAccess = True
                    For Each oParameterization As KeyValuePair(Of Integer, Byte()) In lstSingleParameterParameterization
                        ' Rebuilds the same device-order copy as in the write loop so it can be
                        ' compared with the raw read.
                        Dim aWriteSingleParameter As Byte() = CType(oParameterization.Value.Clone(), Byte())
                        If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.Little AndAlso BitConverter.IsLittleEndian Then
                            Array.Reverse(aWriteSingleParameter)
                        End If
                        Dim aReadSingleParameter As Byte() = {}
                        ' Requests exactly as many bytes as the stored value holds.
                        oSingleParameterResult = oConnectedControlboxInfo.Controlbox.Read(oParameterType, _
                                                                                          oParameterization.Key, _
                                                                                          aReadSingleParameter, _
                                                                                          oParameterization.Value.Length, _
                                                                                          bFirstDeviceAccess)
                        ' Same break and continue rules as the in-loop verification; the last
                        ' failing entry decides the returned code.
                        If oSingleParameterResult.IsError Then
                            oResultError = enCommunicationErrors.FailedRead
                            If Not bBreakOnError Then Continue For
                            Exit For
                        Else
                            If Not compareArraysEqual(aWriteSingleParameter, aReadSingleParameter) Then
                                oResultError = enCommunicationErrors.InvalidDeviceValue
                                If bBreakOnError Then Exit For
                            End If
                        End If
                    Next
                End If
            End If
            ' The result is OK only if every write succeeded and every required read-back and
            ' commit succeeded.
            Return oResultError

        End Function

        ''' <summary>
        ''' Runs uploadSingleParameter over each box, optionally connecting first. Both ByRef
        ''' dictionaries are replaced with new ones, so any earlier contents are dropped. A box
        ''' lands in exactly one of them: its parameter list on success, or its error code on
        ''' failure. The return value is the code of the last failing box, or OK. A box listed twice
        ''' makes the dictionary Add throw. ErrorPacketInfo is shared by all boxes, so it keeps the
        ''' packet info from the last box whose read reported one.
        ''' </summary>
        Protected Function uploadSingleParameterAllConnectedControlboxList(ByRef ErrorPacketInfo As SPacketInfo, _
                                                                           ByVal lstParameterList As List(Of Integer), _
                                                                           ByVal oParameterType As Base.CB.DataTypes.EParameterTypes, _
                                                                           ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))), _
                                                                           Optional ByVal bSendConnect As Boolean = True, _
                                                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                                                                           Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            ' A Nothing list means all boxes currently in ConnectedControlboxInfoList.
            If IsNothing(lstConnectedControlboxInfo) Then lstConnectedControlboxInfo = ConnectedControlboxInfoList
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK


            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)

            dictSingleParameterList = New Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte())))
            For Each oConnectedControlBoxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                ' A fresh list is built for each box; uploadSingleParameter replaces it again
                ' through its ByRef parameter.
                Dim lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())) = New List(Of KeyValuePair(Of Integer, Byte()))
                If bSendConnect Then connectControlbox(oConnectedControlBoxInfo)
                Dim oExceptionHandling As enCommunicationErrors = uploadSingleParameter(ErrorPacketInfo, _
                                                                                        oConnectedControlBoxInfo, lstParameterList, _
                                                                                        oParameterType, _
                                                                                        lstSingleParameterParameterization)
                ' A failed box's partial list is discarded rather than stored.
                If oExceptionHandling <> enCommunicationErrors.OK Then
                    oResultError = oExceptionHandling
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlBoxInfo, oExceptionHandling)
                Else
                    dictSingleParameterList.Add(oConnectedControlBoxInfo, lstSingleParameterParameterization)
                End If
            Next


            Return oResultError
        End Function


        ' needs write and read to do single parameter, so we can not place it int other class, because ther is no base to define read 
        ' alternative would be abstract functions and then we would need them in every derivation !
        Protected Function uploadSingleParameter(ByRef oErrorPacketInfo As SPacketInfo, _
                                                 ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                 ByVal lstParameterList As List(Of Integer), _
                                                 ByVal oParameterType As Base.CB.DataTypes.EParameterTypes, _
                                                 ByRef lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())) _
                                                 ) As enCommunicationErrors

            ' Reads every requested ID as a 4-byte value and returns the pairs in
            ' lstSingleParameterParameterization, which is always replaced. Reading stops at the
            ' first real failure, leaving the list holding only the IDs read before it. An error
            ' that CheckErrorForLL_FieldNotSetError accepts counts as success, and the entry is
            ' still added.
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oSingleParameterResult As New SCommunicationError(ECommunicationError.None,
                                                                  "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                                  "uploadSingleParameter" _
                                                                  , 8383)
            ' True only for the first Read of this upload; afterwards every read passes False.
            Dim bFirstDeviceAccess As Boolean = True

            ' initializing of the byte array is done, once the new value comes from the cb

            lstSingleParameterParameterization = New List(Of KeyValuePair(Of Integer, Byte()))

            ' Each ID gets its own new buffer, so entries added to the list never share an array.
            For Each iParameterID As Integer In lstParameterList
                Dim aSingleParameter As Byte() = New Byte(3) {}
                ' try to identify here inconsistent software version data
                ' line is failing, because page and so is wrong
                oSingleParameterResult = oConnectedControlboxInfo.Controlbox.Read(oParameterType, _
                                                                                  iParameterID, _
                                                                                  aSingleParameter, _
                                                                                  4, _
                                                                                  bFirstDeviceAccess)

                ' if identification was done with waking up device now the reading is done without wakeup

                If oSingleParameterResult.IsError AndAlso Not CheckErrorForLL_FieldNotSetError(oConnectedControlboxInfo.Controlbox, oSingleParameterResult) Then
                    ' Both paths leave the loop; the only difference is whether the failing
                    ' packet's info is copied out first.
                    oResultError = enCommunicationErrors.FailedRead
                    If Not oSingleParameterResult.HasInternalPacketInfo Then Exit For
                    oErrorPacketInfo = oSingleParameterResult.InternalPacketInfo
                    Exit For
                Else
                    ' there is no need to extract the byte array because it should be provided as value byte array readily processed in parsed form
                    If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.Little AndAlso BitConverter.IsLittleEndian AndAlso Not aSingleParameter Is Nothing Then
                        Array.Reverse(aSingleParameter)
                    End If
                    ' Pairs keep the order of lstParameterList.
                    lstSingleParameterParameterization.Add(New KeyValuePair(Of Integer, Byte())(iParameterID, aSingleParameter))
                End If
                bFirstDeviceAccess = False
            Next
            ' Runs after success too, so oErrorPacketInfo reflects the last Read's packet info
            ' whenever one exists, not only on failure.
            If oSingleParameterResult.HasInternalPacketInfo Then
                oErrorPacketInfo = oSingleParameterResult.InternalPacketInfo
            End If
            Return oResultError

        End Function

        ''' <summary>
        ''' Single-ID variant that leaves the first-access flag to the caller. On success,
        ''' aSingleParameter is replaced by a new 4-byte array in the same byte order as the list
        ''' variant. On failure, the caller's array is left as it was and FailedRead is returned.
        ''' </summary>
        Protected Function uploadSingleParameter(ByRef oErrorPacketInfo As SPacketInfo, _
                                                 ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                 ByVal iParameterID As Integer, _
                                                 ByVal oParameterType As Base.CB.DataTypes.EParameterTypes, _
                                                 ByRef aSingleParameter As Byte(), _
                                                 bFirstDeviceAccess As Boolean _
                                                 ) As enCommunicationErrors

            ' Stays OK when the read succeeds or when CheckErrorForLL_FieldNotSetError accepts its
            ' error.
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oSingleParameterResult As New SCommunicationError(ECommunicationError.None,
                                                                  "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                                  "uploadSingleParameter" _
                                                                  , 8439)
            ' initializing of the byte array is done, once the new value comes from the cb

            Dim aTempValueArray As Byte() = New Byte(3) {}
            ' try to identify here inconsistent software version data
            ' line is failing, because page and so is wrong
            oSingleParameterResult = oConnectedControlboxInfo.Controlbox.Read(oParameterType, _
                                                                              iParameterID, _
                                                                              aTempValueArray, _
                                                                              4, _
                                                                              bFirstDeviceAccess)

            ' An accepted field-not-set error takes the success path, so the caller receives the
            ' buffer as Read left it.
            If oSingleParameterResult.IsError AndAlso Not CheckErrorForLL_FieldNotSetError(oConnectedControlboxInfo.Controlbox, oSingleParameterResult) Then
                oResultError = enCommunicationErrors.FailedRead
                If oSingleParameterResult.HasInternalPacketInfo Then
                    oErrorPacketInfo = oSingleParameterResult.InternalPacketInfo
                End If
            Else
                ' there is no need to extract the byte array because it should be provided as value byte array readily processed in parsed form
                If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.Little AndAlso BitConverter.IsLittleEndian AndAlso Not aTempValueArray Is Nothing Then
                    Array.Reverse(aTempValueArray)
                End If
                aSingleParameter = aTempValueArray
            End If

            ' Repeats the packet-info copy so it is also set after an accepted read that carries
            ' packet info.
            If oSingleParameterResult.HasInternalPacketInfo Then
                oErrorPacketInfo = oSingleParameterResult.InternalPacketInfo
            End If

            Return oResultError

        End Function


        ''' <summary>
        ''' Runs verifySingleParameter with the same expected list on each box and collects failing
        ''' boxes in a newly created error dictionary. Every box starts with the caller's
        ''' bFirstDeviceAccess value, because it is passed by value. Unlike the upload wrapper, no
        ''' connect is sent before each box.
        ''' </summary>
        Protected Function verifySingleParameterAllConnectedControlboxList(ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), _
                                                                           Optional ByVal bCommit As Boolean = False, _
                                                                           Optional ByVal bFirstDeviceAccess As Boolean = True, _
                                                                           Optional ByVal oParameterType As Base.CB.DataTypes.EParameterTypes = Base.CB.DataTypes.EParameterTypes.PARAMETER_GLOBAL, _
                                                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                                                                           Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            If IsNothing(lstConnectedControlboxInfo) Then lstConnectedControlboxInfo = ConnectedControlboxInfoList
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            ' Verifying continues across boxes after a failure; the returned code is the last
            ' failing box's code.
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oExceptionHandling As enCommunicationErrors = verifySingleParameter(oConnectedControlboxInfo, lstSingleParameterList, _
                                                                                        bCommit, _
                                                                                        bFirstDeviceAccess, _
                                                                                        oParameterType)
                If oExceptionHandling <> enCommunicationErrors.OK Then
                    oResultError = oExceptionHandling
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oExceptionHandling)
                End If
            Next


            Return oResultError
        End Function

        ''' <summary>
        ''' Reads each expected ID back, puts it into the list's byte order and compares it with the
        ''' stored value, stopping at the first mismatch or read failure. The commit runs only when
        ''' all comparisons pass.
        ''' </summary>
        Protected Function verifySingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                     ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())), _
                                                     Optional ByVal bCommit As Boolean = False, _
                                                     Optional ByVal bFirstDeviceAccess As Boolean = True, _
                                                     Optional ByVal oParameterType As Base.CB.DataTypes.EParameterTypes = Base.CB.DataTypes.EParameterTypes.PARAMETER_GLOBAL _
                                                     ) As enCommunicationErrors

            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK
            Dim oSingleParameterResult As New SCommunicationError(ECommunicationError.None,
                                                                  "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                                  "verifySingleParameter" _
                                                                  , 8505)

            ' Computed once and passed to compareArraysEqual for every entry.
            Dim bIsSolarPack As Boolean = False
            If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.SolarPackCan Then
                bIsSolarPack = True
            End If
            For Each oParameterization As KeyValuePair(Of Integer, Byte()) In lstSingleParameterParameterization
                If oConnectedControlboxInfo.Controlbox.DeviceType = EDevice.SolarPackCan AndAlso _
                   oParameterization.Key = &H1000090 Then
                    ' dont try to read or write LCD Language
                    ' skip this item
                Else
                    ' The receive buffer is always 4 bytes; only the requested length follows the
                    ' stored value.
                    Dim aSingleParameter As Byte() = New Byte(3) {}
                    Dim aParameterization As Byte() = oParameterization.Value
                    ' even if the device access will fail, so at least we will have correct length for exception creating
                    Dim iLength As Integer = CType(IIf(aParameterization.Length > 0, aParameterization.Length, 4), Integer)
                    oSingleParameterResult = oConnectedControlboxInfo.Controlbox.Read(oParameterType, _
                                                                                      oParameterization.Key, _
                                                                                      aSingleParameter, _
                                                                                      iLength, _
                                                                                      bFirstDeviceAccess)

                    ' For boxes outside the DIII class, the read result is always evaluated and
                    ' the field-not-set check is not even called. For DIII boxes, an error that
                    ' CheckErrorForLL_FieldNotSetError accepts skips the comparison and leaves the
                    ' entry as passed.
                    If Not oConnectedControlboxInfo.CBVersionInfo.DeviceClass = EDeviceClasses.DIII OrElse
                       Not CheckErrorForLL_FieldNotSetError(oConnectedControlboxInfo.Controlbox, oSingleParameterResult) Then

                        If oSingleParameterResult.IsError Then
                            oResultError = enCommunicationErrors.FailedRead
                        Else
                            ' there is no need to extract the byte array because it should be provided as value byte array readily processed in parsed form
                            If oConnectedControlboxInfo.CBVersionInfo.Endianess = EEndian.Little AndAlso BitConverter.IsLittleEndian Then
                                ' Reverses the raw read in the same little/little case as the
                                ' upload, so it matches the stored value's order.
                                Array.Reverse(aSingleParameter)
                            End If
                            ' we have to trim single parameter and parameterization only for Solar Pack Overview
                            If oConnectedControlboxInfo.CBVersionInfo.DeviceClass = EDeviceClasses.DIII Then
                                ' Both sides are trimmed with the same arguments, so the
                                ' comparison sees them treated alike; the stored list itself is
                                ' not changed, only the local reference is.
                                aSingleParameter = TrimByteArray(aSingleParameter, True, True)
                                aParameterization = TrimByteArray(oParameterization.Value, True, True)
                            End If

                            If Not compareArraysEqual(aSingleParameter, aParameterization, bIsSolarPack) Then
                                oResultError = enCommunicationErrors.InvalidDeviceValue
                            End If

                        End If
                    End If
                    ' Cleared after the first entry that is actually read; the skipped ID does not
                    ' clear it.
                    bFirstDeviceAccess = False
                    ' Either failure code ends the loop, so at most one failure is reported per
                    ' box.
                    If Not oResultError = enCommunicationErrors.OK Then Exit For
                End If
            Next

            ' if everything is OK, so verify was done successfully
            If bCommit AndAlso oResultError = enCommunicationErrors.OK Then
                ' The commit result replaces OK, so a failed commit is reported as
                ' FailedWriteCommit.
                oResultError = commitSingleParameter(oConnectedControlboxInfo, oParameterType)
            End If
            Return oResultError

        End Function


        ''' <summary>
        ''' Commits pending single parameters of the given type on each box and records the boxes
        ''' whose commit fails in a newly created error dictionary. Every box is tried even after a
        ''' failure, and the return value is the last failing box's code, or OK.
        ''' </summary>
        Protected Function commitSingleParameterAllConnectedControlboxList(ByVal oParameterType As EParameterTypes, _
                                                                           Optional ByVal bSendConnect As Boolean = True, _
                                                                           Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                                                                           Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors

            ' A Nothing list means all boxes currently in ConnectedControlboxInfoList.
            If IsNothing(lstConnectedControlboxInfo) Then lstConnectedControlboxInfo = ConnectedControlboxInfoList
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            For Each oConnectedControlBoxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                Dim oExceptionHandling As enCommunicationErrors = commitSingleParameter(oConnectedControlBoxInfo, oParameterType)
                If oExceptionHandling <> enCommunicationErrors.OK Then
                    oResultError = oExceptionHandling
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlBoxInfo, oExceptionHandling)
                End If
            Next


            Return oResultError
        End Function


        ''' <summary>
        ''' Sends the single-parameter commit for one parameter type to the box. Any error the box
        ''' reports is reported as FailedWriteCommit; otherwise the result is OK.
        ''' </summary>
        Protected Function commitSingleParameter(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                 ByVal oParameterType As EParameterTypes) As enCommunicationErrors
            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK

            If oConnectedControlboxInfo.Controlbox.SingleParameterCommit(oParameterType).IsError Then
                oResultError = enCommunicationErrors.FailedWriteCommit
            End If

            Return oResultError
        End Function

        ''' <summary>
        ''' Connects to each box in turn and collects its formatted ID value in a dictionary keyed
        ''' by box. Unsupported or failed reads appear as empty strings, not as missing keys. A box
        ''' listed twice makes Add throw.
        ''' </summary>
        Protected Function readIDDataParsedAllConnectedControlboxList(ByVal oEnCBID As ECBIDData, _
                                                                      Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) _
                                                                                        As Dictionary(Of clsConnectedControlboxInfo, String)


            If IsNothing(lstConnectedControlboxInfo) Then lstConnectedControlboxInfo = ConnectedControlboxInfoList

            Dim dictControlboxIDData As New Dictionary(Of clsConnectedControlboxInfo, String)

            ' The container is built over all boxes' Controlbox objects before any read and is
            ' disposed once the loop ends, including when a read throws.
            Using oMulticastCBContainer = New Base.CB.MulticastCBContainer( _
                                                              lstConnectedControlboxInfo.Select(Function(x) x.Controlbox).ToList)
                For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo
                    connectControlbox(oConnectedControlboxInfo)
                    Dim sValue As String = readIDDataParsed(oConnectedControlboxInfo, oEnCBID)

                    dictControlboxIDData.Add(oConnectedControlboxInfo, sValue)
                Next
            End Using
            Return dictControlboxIDData
        End Function

        ''' <summary>
        ''' Builds the ID buffer from the box's parser for its device type, then fills it through
        ''' readIDDataLowLevel. A read error or a negative type identifier returns an empty string;
        ''' otherwise the bytes are handed to the matching clsCBIDData element, which formats them.
        ''' </summary>
        Protected Function readIDDataParsed(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                            ByVal oEnCBID As ECBIDData) As String

            Dim oResultError As New SCommunicationError(ECommunicationError.None,
                                                        "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                        "readIDDataParsed" _
                                                        , 8641)
            ' declaration of data type and length identifier of the requested id data
            Dim iDataTypeIdentifier As Integer = 0
            ' output variable for read length of data type identifier (0: invalid, -1: length flexible), this variable did arrive every time
            Dim sDataReadParsed As String = ""

            ' directly instance every requested cb id data
            ' invoke the correct instance for the device and version which is requested

            Dim aCBIDDataTypes As Byte() = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oEnCBID, oConnectedControlboxInfo.Controlbox.DeviceType)
            ' Fills aCBIDDataTypes in place and sets iDataTypeIdentifier through the ByRef
            ' arguments; both are used below.
            oResultError = readIDDataLowLevel(oConnectedControlboxInfo, oEnCBID, aCBIDDataTypes, iDataTypeIdentifier)

            ' A negative identifier counts as unsupported, just like a read error; zero and
            ' positive values go on to parsing.
            If oResultError.IsError OrElse iDataTypeIdentifier < 0 Then
                ' if the CBIDData is not supported by this device or this type of device

            Else
                ' proceed operation in the case of validated getlength only in valid length cases
                ' no supported length for data (hardware generation for example) will result in length 0 
                ' in this case there is no data available and you also must not process it (so we just give an empty string back and handle this as not supported by hardware data)

                Dim oCBIDData As clsCBIDDataElement = New clsCBIDData(oConnectedControlboxInfo) _
                                                                        .getControlboxIDDataElement(oEnCBID)
                ' The element receives the filled buffer itself and formats from it.
                oCBIDData.RawData = aCBIDDataTypes
                sDataReadParsed = oCBIDData.FormattedValue

            End If

            Return sDataReadParsed

        End Function

        ''' <summary>
        ''' Runs readIDDataRaw over each box without sending a connect. Both ByRef dictionaries are
        ''' replaced with new ones, and each box lands in exactly one: raw bytes on success, or its
        ''' error code on failure. The return value is the last failing box's code, or OK.
        ''' </summary>
        Protected Function readIDDataRawAllConnectedControlboxList(ByVal oEnCBID As ECBIDData, _
                                                                   ByRef dictIDRawData As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                                                   Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing, _
                                                                   Optional ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors


            If IsNothing(lstConnectedControlboxInfo) Then lstConnectedControlboxInfo = ConnectedControlboxInfoList

            Dim oResultError As enCommunicationErrors = enCommunicationErrors.OK

            dictConnectedControlboxInfoWithErrors = New Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors)
            dictIDRawData = New Dictionary(Of clsConnectedControlboxInfo, Byte())
            For Each oConnectedControlboxInfo As clsConnectedControlboxInfo In lstConnectedControlboxInfo

                ' Placeholder only; readIDDataRaw replaces it with the parser's buffer.
                Dim aIDRawData As Byte() = {}
                Dim oExceptionHandling As enCommunicationErrors = readIDDataRaw(oConnectedControlboxInfo, oEnCBID, aIDRawData)
                If oExceptionHandling <> enCommunicationErrors.OK Then
                    oResultError = oExceptionHandling
                    dictConnectedControlboxInfoWithErrors.Add(oConnectedControlboxInfo, oExceptionHandling)
                Else
                    dictIDRawData.Add(oConnectedControlboxInfo, aIDRawData)
                End If
            Next


            Return oResultError
        End Function

        ''' <summary>
        ''' Returns the ID data bytes through btar. btar is replaced by the parser's buffer even
        ''' when the read fails, so the caller must check the result before using it. A read error
        ''' or a negative type identifier gives FailedRead.
        ''' </summary>
        Protected Function readIDDataRaw(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                         ByVal oEnCBID As ECBIDData, ByRef btar As Byte()) As enCommunicationErrors

            Dim oResultError As New SCommunicationError(ECommunicationError.None,
                                                        "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                        "readIDDataRaw" _
                                                        , 8704)
            Dim iReturnError As enCommunicationErrors = enCommunicationErrors.OK
            ' declaration of data type and length identifier of the requested id data
            Dim iDataTypeIdentifier As Integer = 0


            ' setting and retrieving data with cb parameters numbers from enum
            ' directly instance every requested cb parameter
            ' invoke the correct instance for the device and version which is requested
            oConnectedControlboxInfo.Controlbox.IsAlive()


            ' The buffer's size and layout come from the parser for this ID and device type, so
            ' btar has the expected length before it is filled.
            btar = oConnectedControlboxInfo.CBIDInfoParser.createByteArrayForControlboxID(oEnCBID, oConnectedControlboxInfo.Controlbox.DeviceType)
            oResultError = readIDDataLowLevel(oConnectedControlboxInfo, oEnCBID, btar, iDataTypeIdentifier)

            ' Same acceptance rule as readIDDataParsed: no error and an identifier of zero or
            ' more.
            If Not oResultError.IsError AndAlso iDataTypeIdentifier >= 0 Then
                iReturnError = enCommunicationErrors.OK
            Else
                iReturnError = enCommunicationErrors.FailedRead
            End If

            Return iReturnError

        End Function

        ''' <summary>
        ''' Tries readIDDataLowLevel up to iRetries + 1 times, which is 2 with the default. It
        ''' returns True only when the reported length matches the parser's expected length for this
        ''' ID and device, or when the length is flexible and positive. A negative iRetries gives a
        ''' single attempt.
        ''' </summary>
        Private Function readIDDataLowLevelRetry(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                 ByVal oCBID As ECBIDData, _
                                                 ByRef aDataRead As Byte(), _
                                                 ByRef iResult As Integer, _
                                                 Optional ByVal iRetries As Integer = 1, _
                                                 Optional ByRef oErrorCode As EXCPErrorPacketCode = EXCPErrorPacketCode.ERR_NONE) As Boolean

            Dim oResultError As New SCommunicationError(ECommunicationError.None,
                                                        "CommHigh\SRC\CoreClassesHelper\clsCommunicationBaseHandler.vb", _
                                                        "readIDDataLowLevelRetry" _
                                                        , 8730)
            ' Stays False on every attempt that does not meet the length rule.
            Dim bResult As Boolean = False
            ' Set by getLength through its ByRef argument on each check; the flexible case accepts
            ' any positive length.
            Dim bLengthFlexible As Boolean = False
            iResult = 0
            If iRetries < 0 Then iRetries = 0

            Try
                ' With iRetries = 2 this runs attempts 0, 1 and 2; the loop ends early on an
                ' accepted length or a not-available error.
                For iRetry As Integer = 0 To iRetries
                    ' The shared pause setting is saved before each attempt so it can be restored
                    ' afterwards.
                    Dim bPauseMulticastCommunication As Boolean = CommunicationHelper.CBCommunicationObject.PauseMulticastCommunication
                    iResult = 0
                    Try
                        ' retries are done without multicast communication in parallel
                        CommunicationHelper.CBCommunicationObject.PauseMulticastCommunication = iRetry > 0
                        oResultError = readIDDataLowLevel(oConnectedControlboxInfo, oCBID, aDataRead, iResult, oErrorCode)
                    Finally
                        ' In the Finally block, so the saved setting comes back even if the read
                        ' throws.
                        CommunicationHelper.CBCommunicationObject.PauseMulticastCommunication = bPauseMulticastCommunication
                    End Try

                    If Not oResultError.IsError Then
                        ' Example: if getLength returns 6 and the read reports 6, the attempt is
                        ' accepted; if the length is flexible, a reported 10 is also accepted, but
                        ' 0 is not.
                        If iResult = oConnectedControlboxInfo.CBIDInfoParser.getLength(oCBID, oConnectedControlboxInfo.Controlbox.DeviceType, bLengthFlexible) OrElse _
                           (iResult > 0 And bLengthFlexible) Then
                            bResult = True
                            Exit For
                        End If
                    End If

                    ' no retry if the device reports that the id data is not available
                    If oErrorCode = EXCPErrorPacketCode.ERR_ID_NOT_AVAILABLE Then
                        ' The box reports that this ID is not available, so more attempts would
                        ' give the same answer.
                        bResult = False
                        Exit For
                    End If
                    bResult = False
                Next
            Catch ex As Exception
                ' Any exception from the reads or the length check ends all attempts with False;
                ' the pause setting was already restored by the inner Finally.
                bResult = False
            End Try

            Return bResult

        End Function

#End Region

    End Class

End Namespace
