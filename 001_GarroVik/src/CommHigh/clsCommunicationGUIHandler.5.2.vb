' Runs the base handler's image, LCL and single-parameter upload, verify, download and commit
' operations, plus raw data reads, for GUI callers, with one extra leading enCCThreadHandling
' argument on each call. Every method except the first uploadAndParseLCL overload follows the same
' steps: pass that value to pauseCCThreadIfNecessary, run the matching base routine inside
' SyncLock Padlock, leave the lock, then call resumeCCThreadIfNecessary with the same value and
' enConnectionState.Check4Alive. The first uploadAndParseLCL overload instead takes the lock
' itself and then delegates to the second overload. Padlock is the state these wrappers share;
' holding it keeps their device exchanges on one handler from overlapping. Overloads come in three
' forms: no box argument, an explicit box or list of boxes, or an AllConnectedControlboxList
' routine, and many also forward an optional ByRef per-box error dictionary.
Imports Garrovik.Communication

Namespace CommHigh
    Partial Public Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler


#Region " Declarations "

#End Region

#Region " Construction "

#End Region

#Region " Destruction "

#End Region

#Region " Properties "

#End Region

#Region " Methods "

        ''' <summary>
        ''' Reads an image through the base routine for the connected box list. dictDataRead and the
        ''' optional error dictionary are passed on as the caller's variables, so when the base
        ''' overload also takes them ByRef, anything it assigns reaches the caller. bSendConnect
        ''' defaults to True and is forwarded unchanged.
        ''' </summary>
        Public Function uploadImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                              ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                              Optional bSendConnect As Boolean = True,
                                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            ' Err_OK is only a starting value: the base call's result overwrites it before
            ' anything is returned.
            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            ' The pause step runs before SyncLock, outside the lock, so only the base call itself
            ' is serialized.
            pauseCCThreadIfNecessary(oCCThreadHandling)

            ' Padlock is held just for the base call, so two wrappers called on the same handler
            ' from different threads cannot run their exchanges at the same time; the second waits
            ' here.
            SyncLock Padlock
                oRetValue = MyBase.uploadImageAllConnectedControlboxList(dictDataRead,
                                                                         bSendConnect,
                                                                         dictConnectedControlboxInfoWithErrors)
            End SyncLock

            ' Runs after the lock is released and takes the same oCCThreadHandling value that
            ' drove the pause, so one argument decides both the pause and its matching resume.
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            ' The base routine's code is returned as is; this layer does no mapping and no retry.
            Return oRetValue

        End Function

        ''' <summary>
        ''' Its parameter list matches uploadImageAllConnectedControlboxList exactly. The two
        ''' wrappers differ only in which base routine they call.
        ''' </summary>
        Public Function uploadImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                    ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                    Optional bSendConnect As Boolean = True,
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                ' The arguments keep this wrapper's signature order, minus the leading
                ' thread-handling value.
                oRetValue = MyBase.uploadImage(dictDataRead,
                                               bSendConnect,
                                               dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Uploads LCL data into oController through the two-argument base overload. It takes no
        ''' box argument and no output dictionary.
        ''' </summary>
        Public Function uploadLCL(ByVal oCCThreadHandling As enCCThreadHandling,
                                  ByVal oController As ObjectData.IPSCreator) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                ' The second argument is fixed at False, and this wrapper gives the caller no way
                ' to pass True.
                oRetValue = MyBase.uploadLCL(oController,
                                             False)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Adds bIgnoreCBSizeCheck, which defaults to False, ahead of bSendConnect. The base call
        ''' receives the controller, dictDataRead, the size-check flag, bSendConnect and the error
        ''' dictionary in that order.
        ''' </summary>
        Public Function uploadLCLAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                            ByVal oController As ObjectData.IPSCreator,
                                                            ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                                            Optional ByVal bIgnoreCBSizeCheck As Boolean = False,
                                                            Optional bSendConnect As Boolean = True,
                                                            Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.uploadLCLAllConnectedControlboxList(oController,
                                                                       dictDataRead,
                                                                       bIgnoreCBSizeCheck,
                                                                       bSendConnect,
                                                                       dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' This overload's parameters match uploadLCLAllConnectedControlboxList one for one. Only
        ''' the base routine differs. It is told apart from the two-argument uploadLCL above by the
        ''' extra dictDataRead parameter.
        ''' </summary>
        Public Function uploadLCL(ByVal oCCThreadHandling As enCCThreadHandling,
                                  ByVal oController As ObjectData.IPSCreator,
                                  ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()),
                                  Optional ByVal bIgnoreCBSizeCheck As Boolean = False,
                                  Optional bSendConnect As Boolean = True,
                                  Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.uploadLCL(oController,
                                             dictDataRead,
                                             bIgnoreCBSizeCheck,
                                             bSendConnect,
                                             dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Uses FirstConnectedControlboxInfo as the target box and delegates to the five-argument
        ''' overload below. The property is read while Padlock is held.
        ''' </summary>
        Public Function uploadAndParseLCL(ByVal oCCThreadHandling As enCCThreadHandling,
                                          ByVal oController As ObjectData.IPSCreator,
                                          ByVal oFWPlatform As ObjectData.enFirmwarePlatform,
                                          ByVal oFirmware As ObjectData.clsFirmware) As enCommunicationErrors

            ' The overload called here takes Padlock again. VB SyncLock is reentrant for the
            ' owning thread, so the nested acquisition does not block. As a result, its pause step
            ' runs while this thread already holds the lock, and the outer lock is released only
            ' after its resume step returns.
            SyncLock Padlock
                ' A Return inside SyncLock still releases the lock when the function exits.
                Return uploadAndParseLCL(oCCThreadHandling,
                                         oController,
                                         FirstConnectedControlboxInfo,
                                         oFWPlatform,
                                         oFirmware)
            End SyncLock

        End Function

        ''' <summary>
        ''' Uploads the controller's LCL for the given box and then parses it. Both steps happen
        ''' under one hold of Padlock, so no other call that locks Padlock can run between the
        ''' upload and the parse.
        ''' </summary>
        Public Function uploadAndParseLCL(ByVal oCCThreadHandling As enCCThreadHandling,
                                          ByVal oController As ObjectData.IPSCreator,
                                          ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                          ByVal oFWPlatform As ObjectData.enFirmwarePlatform,
                                          ByVal oFirmware As ObjectData.clsFirmware) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                ' This call is unqualified. Overload resolution picks an uploadLCL that takes a
                ' controller, a box info and a Boolean. None of the wrappers in this file
                ' qualifies, because each starts with an enCCThreadHandling value.
                oRetValue = uploadLCL(oController,
                                      oConnectedControlboxInfo,
                                      False)

                ' Parsing only runs on a clean upload. If the upload returns any non-OK code, that
                ' code goes straight to the caller and parseLCL is never called. On Err_OK, the
                ' parse result replaces it.
                If oRetValue = enCommunicationErrors.Err_OK Then

                    ' parseLCL gets the controller, the platform and the firmware, plus Nothing as
                    ' its last argument. It does not get the box info.
                    oRetValue = parseLCL(oController,
                                         oFWPlatform,
                                         oFirmware,
                                         Nothing)

                End If
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Verifies the image without a box argument. bCommit defaults to False and
        ''' iVerifyImageSize to -1, and both are forwarded unchanged when omitted.
        ''' </summary>
        Public Function verifyImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                    Optional ByVal bCommit As Boolean = False,
                                    Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                ' The middle argument is fixed at False. It sits in the position where the
                ' box-specific verifyImage overload below forwards its bDongle flag.
                oRetValue = MyBase.verifyImage(bCommit,
                                               False,
                                               iVerifyImageSize)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Verifies across the connected box list. Unlike the verifyImage overloads without a box
        ''' list, it takes no image size. It forwards only the commit flag, the connect flag and the
        ''' per-box error dictionary.
        ''' </summary>
        Public Function verifyImageAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                              Optional ByVal bCommit As Boolean = False,
                                                              Optional bSendConnect As Boolean = True,
                                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.verifyImageAllConnectedControlboxList(bCommit,
                                                                         bSendConnect,
                                                                         dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Targets an explicit list of boxes. The base call gets lstConnectedControlboxInfo first,
        ''' then the flags and the error dictionary in signature order.
        ''' </summary>
        Public Function verifyImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                    ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                    Optional ByVal bCommit As Boolean = False,
                                    Optional bSendConnect As Boolean = True,
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.verifyImage(lstConnectedControlboxInfo,
                                               bCommit,
                                               bSendConnect,
                                               dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' This is the only verifyImage wrapper that lets the caller set bDongle. With every
        ''' optional parameter omitted, it forwards the box info followed by False, False and -1.
        ''' </summary>
        Public Function verifyImage(ByVal oCCThreadHandling As enCCThreadHandling,
                                    ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                                    Optional ByVal bCommit As Boolean = False,
                                    Optional ByVal bDongle As Boolean = False,
                                    Optional iVerifyImageSize As Integer = -1) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.verifyImage(oConnectedControlboxInfo,
                                               bCommit,
                                               bDongle,
                                               iVerifyImageSize)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Downloads parameter values given as pairs of an Integer key and a Byte array. bCommit,
        ''' bVerify and the parameter type are required here, and they are forwarded exactly as
        ''' given.
        ''' </summary>
        Public Function downloadSingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                                ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                                ByVal bCommit As Boolean,
                                                ByVal oParameterType As IControlBox.EnumParameterType,
                                                ByVal bVerify As Boolean) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.downloadSingleParameter(lstSingleParameterParameterization,
                                                           bCommit,
                                                           oParameterType,
                                                           bVerify)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Takes the same inputs as downloadSingleParameter, plus the optional connect flag and the
        ''' per-box error dictionary. The call goes to the base routine for the connected box list.
        ''' </summary>
        Public Function downloadSingleParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                          ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                                                          ByVal bCommit As Boolean,
                                                                          ByVal oParameterType As IControlBox.EnumParameterType,
                                                                          ByVal bVerify As Boolean,
                                                                          Optional bSendConnect As Boolean = True,
                                                                          Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.downloadSingleParameterAllConnectedControlboxList(lstSingleParameterParameterization,
                                                                                     bCommit,
                                                                                     oParameterType,
                                                                                     bVerify,
                                                                                     bSendConnect,
                                                                                     dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' This wrapper's parameter order differs from the base call's. Here the pair list comes
        ''' after bVerify, while the base receives it straight after the box list. Callers must
        ''' follow this signature, not the base one.
        ''' </summary>
        Public Function downloadSingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                                ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                                ByVal bCommit As Boolean,
                                                ByVal oParameterType As IControlBox.EnumParameterType,
                                                ByVal bVerify As Boolean,
                                                ByVal lstSingleParameterParameterization As List(Of KeyValuePair(Of Integer, Byte())),
                                                Optional bSendConnect As Boolean = True,
                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                ' The arguments are reordered here: box list, pair list, then commit, type,
                ' verify, connect flag and error dictionary.
                oRetValue = MyBase.downloadSingleParameter(lstConnectedControlboxInfo,
                                                           lstSingleParameterParameterization,
                                                           bCommit,
                                                           oParameterType,
                                                           bVerify,
                                                           bSendConnect,
                                                           dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Reads the parameters whose Integer IDs are in lstParameterList. lstSingleParameterList
        ''' is ByRef, so when the base overload also takes it ByRef, the list of key and byte-array
        ''' pairs it assigns reaches the caller.
        ''' </summary>
        Public Function uploadSingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByVal lstParameterList As List(Of Integer),
                                              ByVal oParameterType As IControlBox.EnumParameterType,
                                              ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte()))) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.uploadSingleParameter(lstParameterList,
                                                         oParameterType,
                                                         lstSingleParameterList)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Results come back keyed by box: dictSingleParameterList maps each box info to its own
        ''' list of key and byte-array pairs, not one flat list as in the overload above.
        ''' </summary>
        Public Function uploadSingleParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                        ByVal lstParameterList As List(Of Integer),
                                                                        ByVal oParameterType As IControlBox.EnumParameterType,
                                                                        ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))),
                                                                        Optional bSendConnect As Boolean = True,
                                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.uploadSingleParameterAllConnectedControlboxList(lstParameterList,
                                                                                   oParameterType,
                                                                                   dictSingleParameterList,
                                                                                   bSendConnect,
                                                                                   dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Takes the box list first and otherwise keeps the base call's argument order, so, unlike
        ''' the list overload of downloadSingleParameter, nothing is reordered.
        ''' </summary>
        Public Function uploadSingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                              ByVal lstParameterList As List(Of Integer),
                                              ByVal oParameterType As IControlBox.EnumParameterType,
                                              ByRef dictSingleParameterList As Dictionary(Of clsConnectedControlboxInfo, List(Of KeyValuePair(Of Integer, Byte()))),
                                              Optional bSendConnect As Boolean = True,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.uploadSingleParameter(lstConnectedControlboxInfo,
                                                         lstParameterList,
                                                         oParameterType,
                                                         dictSingleParameterList,
                                                         bSendConnect,
                                                         dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Defaults are bCommit False, bFirstDeviceAccess True and oParameterType CANParameter. A
        ''' call that passes only the thread-handling value and the pair list therefore hands the
        ''' base False, True and CANParameter after the list.
        ''' </summary>
        Public Function verifySingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())),
                                              Optional ByVal bCommit As Boolean = False,
                                              Optional bFirstDeviceAccess As Boolean = True,
                                              Optional oParameterType As IControlBox.EnumParameterType = IControlBox.EnumParameterType.CANParameter) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.verifySingleParameter(lstSingleParameterList,
                                                         bCommit,
                                                         bFirstDeviceAccess,
                                                         oParameterType)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Adds the connect flag and the error dictionary after the same three defaults. Because
        ''' all five optional parameters are positional, a caller who wants to set bSendConnect
        ''' positionally must also supply the three before it, or else use named arguments.
        ''' </summary>
        Public Function verifySingleParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                        ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())),
                                                                        Optional ByVal bCommit As Boolean = False,
                                                                        Optional bFirstDeviceAccess As Boolean = True,
                                                                        Optional oParameterType As IControlBox.EnumParameterType = IControlBox.EnumParameterType.CANParameter,
                                                                        Optional bSendConnect As Boolean = True,
                                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.verifySingleParameterAllConnectedControlboxList(lstSingleParameterList,
                                                                                   bCommit,
                                                                                   bFirstDeviceAccess,
                                                                                   oParameterType,
                                                                                   bSendConnect,
                                                                                   dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' The box list comes before the pair list, the same order the base call receives. The
        ''' three defaults match the other verifySingleParameter overload.
        ''' </summary>
        Public Function verifySingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                              ByVal lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())),
                                              Optional ByVal bCommit As Boolean = False,
                                              Optional bFirstDeviceAccess As Boolean = True,
                                              Optional oParameterType As IControlBox.EnumParameterType = IControlBox.EnumParameterType.CANParameter,
                                              Optional bSendConnect As Boolean = True,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.verifySingleParameter(lstConnectedControlboxInfo,
                                                         lstSingleParameterList,
                                                         bCommit,
                                                         bFirstDeviceAccess,
                                                         oParameterType,
                                                         bSendConnect,
                                                         dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Besides the thread-handling value, it takes only the parameter type. No values, box or
        ''' dictionary are passed to the base commit.
        ''' </summary>
        Public Function commitSingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByVal oParameterType As IControlBox.EnumParameterType) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.commitSingleParameter(oParameterType)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Commits one parameter type on the connected box list. The connect flag and the per-box
        ''' error dictionary are forwarded after the type.
        ''' </summary>
        Public Function commitSingleParameterAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling,
                                                                        ByVal oParameterType As IControlBox.EnumParameterType,
                                                                        Optional bSendConnect As Boolean = True,
                                                                        Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.commitSingleParameterAllConnectedControlboxList(oParameterType,
                                                                                   bSendConnect,
                                                                                   dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Commits one parameter type on an explicit box list. The list goes to the base first,
        ''' then the type, the connect flag and the error dictionary.
        ''' </summary>
        Public Function commitSingleParameter(ByVal oCCThreadHandling As enCCThreadHandling,
                                              ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo),
                                              ByVal oParameterType As IControlBox.EnumParameterType,
                                              Optional bSendConnect As Boolean = True,
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.commitSingleParameter(lstConnectedControlboxInfo,
                                                         oParameterType,
                                                         bSendConnect,
                                                         dictConnectedControlboxInfoWithErrors)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

        ''' <summary>
        ''' Reads raw bytes from the box. aDataRead is ByRef, so when the base overload also takes
        ''' it ByRef, an array it assigns reaches the caller. No box argument or connect flag is
        ''' involved.
        ''' </summary>
        Public Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling,
                                       ByRef aDataRead() As Byte) As enCommunicationErrors

            Dim oRetValue As enCommunicationErrors = enCommunicationErrors.Err_OK

            pauseCCThreadIfNecessary(oCCThreadHandling)

            SyncLock Padlock
                oRetValue = MyBase.readDataFromCB(aDataRead)
            End SyncLock

            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)

            Return oRetValue

        End Function

#End Region

    End Class
End Namespace
