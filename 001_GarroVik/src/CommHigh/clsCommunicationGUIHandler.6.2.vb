#Region "Imports"

Imports Garrovik.PKOM
Imports Garrovik.Communication
Imports Garrovik.Communication.clsCommunication
Imports Garrovik.Communication.IControlBox
Imports Garrovik.DataManagement

Imports System.Threading

#End Region

Namespace CommHigh

    Partial Public Class clsCommunicationGUIHandler
        Inherits clsCommunicationBaseHandler

#Region "Public Function readDataFromCB(...)"

#Region "Read multiple connected Controlboxes data"

        ''' <summary>
        ''' Locked wrapper for a read from several boxes using a prototype array, with results per
        ''' box in dictDataRead. Every public method below follows the same order. First the
        ''' CCThread is paused, then padlock is held only around the inner call, then the CCThread
        ''' is resumed. The pause is requested before waiting for the lock, so a caller blocked on
        ''' padlock has already asked the CCThread to stop. The resume comes only after the lock is
        ''' released. If dictConnectedControlboxInfoWithErrors is omitted, a temporary holding
        ''' Nothing is passed on, and any per-box errors written into it do not reach the caller.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByVal aDataReadPrototype() As Byte, _
                                       ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Declared outside the SyncLock so the result can still be returned after the lock is
            ' released and the CCThread is resumed.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' There is no enCCThreadHandling argument, so this binds to another readDataFromCB
                ' overload and does not call back into this wrapper. dictDataRead and the error
                ' dictionary are passed on by reference, so whatever the inner call assigns ends
                ' up in the caller's variables.
                eCommunicationError = readDataFromCB( _
                                            aDataReadPrototype, _
                                            dictDataRead, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' Same as the prototype variant, but without aDataReadPrototype. The same rule about an
        ''' omitted error dictionary applies.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The argument list starts with a Dictionary, which cannot convert to
                ' enCCThreadHandling, so none of the wrappers in this file can be selected here.
                eCommunicationError = readDataFromCB( _
                                            dictDataRead, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "Read one connected Controlbox data"

        ''' <summary>
        ''' Reads intLength bytes at lngAddress into aDataRead. No box is named in the arguments, so
        ''' the inner call decides which box is used.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByRef aDataRead() As Byte, _
                                       ByVal lngAddress As Int64, _
                                       ByVal intLength As Integer) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' aDataRead is ByRef, so the inner call may hand the caller a new array rather
                ' than only fill the one passed in.
                eCommunicationError = readDataFromCB(aDataRead, _
                                            lngAddress, _
                                            intLength)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "Read multiple connected Controlboxes one band"

        ''' <summary>
        ''' Reads one address range (lngAddress, intLength) from several boxes using a prototype
        ''' array. The results and the optional per-box errors come back through the ByRef
        ''' dictionaries.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByVal aDataReadPrototype() As Byte, _
                                       ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                       ByVal lngAddress As Int64, _
                                       ByVal intLength As Integer, _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Binds to the overload with the same parameter list minus oCCThreadHandling. The
                ' Optional ByRef error dictionary is forwarded as the caller supplied it.
                eCommunicationError = readDataFromCB( _
                                            aDataReadPrototype, _
                                            dictDataRead, _
                                            lngAddress, _
                                            intLength, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' Address-range read from several boxes without a prototype array.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                       ByVal lngAddress As Int64, _
                                       ByVal intLength As Integer, _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Starts with a Dictionary argument, so it cannot resolve to any wrapper in this
                ' file.
                eCommunicationError = readDataFromCB( _
                                            dictDataRead, _
                                            lngAddress, _
                                            intLength, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "Read one connected Controlbox data with data location"

        ''' <summary>
        ''' Single-box address read like the one above, with an extra EDataLocation selecting where
        ''' the range is read from.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByVal EDataLocation As EnumDataLocation, _
                                       ByRef aDataRead() As Byte, _
                                       ByVal lngAddress As Int64, _
                                       ByVal intLength As Integer) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' MyBase fixes this call to the base class implementation, even if this class
                ' declares an overload with the same parameter list. Only this read and
                ' writeIDDataAllConnectedControlboxList use MyBase. The other wrappers rely on
                ' overload resolution.
                eCommunicationError = MyBase.readDataFromCB( _
                                            EDataLocation, _
                                            aDataRead, _
                                            lngAddress, _
                                            intLength)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "Read multiple connected Controlboxes one band with data location"

        ''' <summary>
        ''' Address-range read from several boxes, using a prototype array and an EDataLocation.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByVal aDataReadPrototype() As Byte, _
                                       ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                       ByVal EDataLocation As EnumDataLocation, _
                                       ByVal lngAddress As Int64, _
                                       ByVal intLength As Integer, _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Resolved by overload resolution, not MyBase. The leading Byte array cannot
                ' convert to enCCThreadHandling, so this wrapper is not chosen again.
                eCommunicationError = readDataFromCB( _
                                            aDataReadPrototype, _
                                            dictDataRead, _
                                            EDataLocation, _
                                            lngAddress, _
                                            intLength, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' Address-range read from several boxes with an EDataLocation and no prototype array.
        ''' </summary>
        Public Overloads Function readDataFromCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                       ByRef dictDataRead As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                       ByVal EDataLocation As EnumDataLocation, _
                                       ByVal lngAddress As Int64, _
                                       ByVal intLength As Integer, _
                                       Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' All ByRef arguments are forwarded unchanged, so results written by the inner
                ' call reach the caller directly.
                eCommunicationError = readDataFromCB( _
                                            dictDataRead, _
                                            EDataLocation, _
                                            lngAddress, _
                                            intLength, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#End Region

#Region "writeDataToCB(...)"

#Region "Write the same data to all connected Controlboxes"

        ''' <summary>
        ''' Writes one array to all connected boxes. The result is a count (iBytesWritten), not an
        ''' enCommunicationErrors value, so callers check success differently than with the read
        ''' wrappers. bBeginParameterDownload is True when omitted. aDataWrite is ByRef, so the
        ''' inner call may replace the caller's array.
        ''' </summary>
        Public Overloads Function writeDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                      ByRef aDataWrite() As Byte, _
                                      Optional ByVal bBeginParameterDownload As Boolean = True) As Integer
            ' Declared outside the lock so it can be returned after the resume.
            Dim iBytesWritten As Integer

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' This call has two arguments and the first is a Byte array. Neither write wrapper
                ' in this file accepts that shape, so the call goes to another overload.
                iBytesWritten = writeDataToCB(aDataWrite, _
                                            bBeginParameterDownload)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return iBytesWritten
        End Function

        ''' <summary>
        ''' A separately named variant of the write to all boxes that can also report a per-box
        ''' Integer in dictConnectedControlboxInfo. If that dictionary is omitted, the per-box
        ''' values written into it do not reach the caller.
        ''' </summary>
        Public Overloads Function writeDataToCBAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                ByRef aDataWrite() As Byte, _
                                                                Optional ByVal bBeginParameterDownload As Boolean = True, _
                                                                Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
            Dim iBytesWritten As Integer

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' bBeginParameterDownload is forwarded exactly as received, including its default
                ' of True.
                iBytesWritten = writeDataToCBAllConnectedControlboxList(aDataWrite, _
                                                                            bBeginParameterDownload, _
                                                                            dictConnectedControlboxInfo)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return iBytesWritten
        End Function

#End Region

#Region "Write data to multiple specific connected Controlboxes"

        ''' <summary>
        ''' Writes one array to the boxes in lstConnectedControlboxInfo only. The list is passed
        ''' ByVal, so the inner call cannot replace the caller's list, but it can still change its
        ''' contents.
        ''' </summary>
        Public Overloads Function writeDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                      ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                      ByRef aDataWrite() As Byte, _
                                      Optional ByVal bBeginParameterDownload As Boolean = True, _
                                      Optional ByRef dictConnectedControlboxInfo As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing) As Integer
            ' Declared outside the lock so the count survives the lock release and the resume.
            Dim iBytesWritten As Integer

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The first argument is a List, which cannot convert to enCCThreadHandling, so
                ' neither write wrapper here is selected.
                iBytesWritten = writeDataToCB(lstConnectedControlboxInfo, _
                                            aDataWrite, _
                                            bBeginParameterDownload, _
                                            dictConnectedControlboxInfo)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return iBytesWritten
        End Function

#End Region

#End Region

#Region "Commit written data"

        ''' <summary>
        ''' Commits earlier writes on all connected boxes. The write and its commit are separate
        ''' calls, and each takes and releases padlock on its own. Another thread's operation can
        ''' therefore run between a write and its commit, and the CCThread is resumed in between as
        ''' well.
        ''' </summary>
        Public Overloads Function commitWrittenDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' A single-argument call whose argument is a Dictionary, so it cannot bind to
                ' either commit wrapper in this file.
                eCommunicationError = commitWrittenDataToCB( _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' Commits only on the boxes in lstConnectedControlboxInfo. The same gap between write and
        ''' commit applies as for the overload above.
        ''' </summary>
        Public Overloads Function commitWrittenDataToCB(ByVal oCCThreadHandling As enCCThreadHandling, _
                                              ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Per-box errors come back through the ByRef dictionary only when the caller
                ' supplied one.
                eCommunicationError = commitWrittenDataToCB( _
                                            lstConnectedControlboxInfo, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "Read of ID data"

#Region "Raw ID data"

#Region "RawID - Read data from one connected Controlbox"

        ''' <summary>
        ''' Reads the raw bytes of the ID field oEnCBID into btar. No box is named in the arguments.
        ''' </summary>
        Public Overloads Function readIDDataRaw(ByVal oCCThreadHandling As enCCThreadHandling, _
                                      ByVal oEnCBID As enCBIDData, _
                                      ByRef btar() As Byte) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Two arguments cannot match the three-parameter wrapper above, so this binds to
                ' another readIDDataRaw overload. btar is ByRef, so the caller may receive a new
                ' array.
                eCommunicationError = readIDDataRaw( _
                                            oEnCBID, _
                                            btar)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "RawID - Read data from AllConnectedControlboxList"

        ''' <summary>
        ''' Reads the raw ID field oEnCBID from all connected boxes into dictIDRawData, keyed by
        ''' box.
        ''' </summary>
        Public Overloads Function readIDDataRawAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                ByVal oEnCBID As enCBIDData, _
                                                                ByRef dictIDRawData As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                                                Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' dictIDRawData is ByRef, so the caller's variable may end up pointing at a
                ' dictionary created by the inner call.
                eCommunicationError = readIDDataRawAllConnectedControlboxList( _
                                            oEnCBID, _
                                            dictIDRawData, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "RawID - Read data from List of connected controlboxes"

        ''' <summary>
        ''' Reads the raw ID field oEnCBID from the boxes in lstConnectedControlboxInfo only.
        ''' </summary>
        Public Overloads Function readIDDataRaw(ByVal oCCThreadHandling As enCCThreadHandling, _
                                      ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                      ByVal oEnCBID As enCBIDData, _
                                      ByRef dictIDRawData As Dictionary(Of clsConnectedControlboxInfo, Byte()), _
                                      Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The first argument is a List, so neither readIDDataRaw wrapper in this file can
                ' be selected.
                eCommunicationError = readIDDataRaw( _
                                            lstConnectedControlboxInfo, _
                                            oEnCBID, _
                                            dictIDRawData, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#End Region

#Region "Parsed ID data"

#Region "ParsedID - Read data from one connected Controlbox"

        ''' <summary>
        ''' Returns the parsed ID field oEnCBID as a String instead of an error code. A caller
        ''' therefore cannot tell a failed read from an empty value through this method.
        ''' </summary>
        Public Overloads Function readIDDataParsed(ByVal oCCThreadHandling As enCCThreadHandling, _
                                         ByVal oEnCBID As enCBIDData) As String
            ' The initial empty string is overwritten inside the lock before Return is reached,
            ' unless the inner call throws.
            Dim strIDParsedData As String = ""

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' A single argument does not fit the two-parameter wrapper, so this resolves to
                ' another readIDDataParsed overload.
                strIDParsedData = readIDDataParsed( _
                                            oEnCBID)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return strIDParsedData
        End Function

#End Region

#Region "ParsedID - Read data from AllConnectedControlboxList"

        ''' <summary>
        ''' Returns the parsed ID field oEnCBID for all connected boxes, keyed by box.
        ''' </summary>
        Public Overloads Function readIDDataParsedAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                   ByVal oEnCBID As enCBIDData) As Dictionary(Of clsConnectedControlboxInfo, String)
            Dim dictIDRawData As New Dictionary(Of clsConnectedControlboxInfo, String)

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The caller receives whatever dictionary instance the inner call returns. It is
                ' built while padlock is held but read by the caller after the lock has been
                ' released.
                dictIDRawData = readIDDataParsedAllConnectedControlboxList( _
                                            oEnCBID)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return dictIDRawData
        End Function

#End Region

#Region "ParsedID - Read data from List of connected controlboxes"

        ''' <summary>
        ''' Returns the parsed ID field oEnCBID for the boxes in lstConnectedControlboxInfo only.
        ''' </summary>
        Public Overloads Function readIDDataParsed(ByVal oCCThreadHandling As enCCThreadHandling, _
                                         ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                         ByVal oEnCBID As enCBIDData) As Dictionary(Of clsConnectedControlboxInfo, String)
            Dim dictIDRawData As New Dictionary(Of clsConnectedControlboxInfo, String)

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The first argument is a List, so neither readIDDataParsed wrapper here matches.
                ' The returned dictionary replaces the local one.
                dictIDRawData = readIDDataParsed( _
                                            lstConnectedControlboxInfo, _
                                            oEnCBID)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return dictIDRawData
        End Function

#End Region

#End Region

#End Region

#Region "Write ID Data low level methods"

#Region "Write the same data to all connected Controlboxes"

        ''' <summary>
        ''' Low-level write of the ID field oCBID to all connected boxes. It returns a count rather
        ''' than an enCommunicationErrors value.
        ''' </summary>
        Public Overloads Function writeIDDataLowLevel(ByVal oCCThreadHandling As enCCThreadHandling, _
                                            ByVal oCBID As enCBIDData, _
                                            ByRef aDataWrite() As Byte) As Integer
            ' Declared outside the lock so it can be returned after the resume.
            Dim iBytesWritten As Integer

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Two arguments starting with an enum cannot fill the three- or four-parameter
                ' wrappers here, so this goes to another writeIDDataLowLevel overload.
                iBytesWritten = writeIDDataLowLevel( _
                                            oCBID, _
                                            aDataWrite)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return iBytesWritten
        End Function

        ''' <summary>
        ''' Low-level write of the ID field oCBID to all connected boxes, returning a count per box.
        ''' lstConnectedControlboxInfoWithErrors is ByVal, unlike the error parameters elsewhere in
        ''' this file. The inner call can add entries to a list the caller supplies, but a list it
        ''' creates itself never reaches the caller. When the parameter is omitted, no error list
        ''' comes back at all.
        ''' </summary>
        Public Overloads Function writeIDDataLowLevelAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                                      ByVal oCBID As enCBIDData, _
                                                                      ByRef aDataWrite() As Byte, _
                                                                      Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, Integer)
            ' Declared outside the lock so it can be returned after the resume.
            Dim dictBytesWritten As Dictionary(Of clsConnectedControlboxInfo, Integer)

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The returned dictionary is whatever the inner call produced under the lock.
                dictBytesWritten = writeIDDataLowLevelAllConnectedControlboxList( _
                                            oCBID, _
                                            aDataWrite, _
                                            lstConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return dictBytesWritten
        End Function

#End Region

#Region "Write data to multiple specific connected Controlboxes"

        ''' <summary>
        ''' Low-level write of the ID field oCBID to the boxes in lstConnectedControlboxInfo,
        ''' returning a count per box. The error list is passed ByVal here as well.
        ''' </summary>
        Public Overloads Function writeIDDataLowLevel(ByVal oCCThreadHandling As enCCThreadHandling, _
                                            ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                            ByVal oCBID As enCBIDData, _
                                            ByRef aDataWrite() As Byte, _
                                            Optional ByVal lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, Integer)
            ' Declared outside the lock so it can be returned after the resume.
            Dim dictBytesWritten As Dictionary(Of clsConnectedControlboxInfo, Integer)

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The second argument is an enum, not a List, so this call cannot resolve back to
                ' this wrapper.
                dictBytesWritten = writeIDDataLowLevel( _
                                            lstConnectedControlboxInfo, _
                                            oCBID, _
                                            aDataWrite, _
                                            lstConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return dictBytesWritten
        End Function

#End Region

#End Region

#Region "Write ID Data high level methods"

#Region "Write the same data to all connected Controlboxes"

        ''' <summary>
        ''' High-level write of the ID field oCBID to all connected boxes. Unlike
        ''' writeIDDataLowLevel, it returns an enCommunicationErrors value instead of a count.
        ''' </summary>
        Public Overloads Function writeIDData(ByVal oCCThreadHandling As enCCThreadHandling, _
                                    ByVal oCBID As enCBIDData, _
                                    ByRef aDataWrite() As Byte) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' Two arguments cannot satisfy either writeIDData wrapper in this file, which need
                ' at least three.
                eCommunicationError = writeIDData( _
                                            oCBID, _
                                            aDataWrite)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

        ''' <summary>
        ''' High-level write of the ID field oCBID to every connected box, with optional per-box
        ''' errors. If the error dictionary is omitted, errors written into it are lost to the
        ''' caller.
        ''' </summary>
        Public Overloads Function writeIDDataAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                              ByVal oCBID As enCBIDData, _
                                                              ByRef aDataWrite() As Byte, _
                                                              Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' MyBase fixes the target to the base class member with this name, regardless of
                ' overloads declared in this class.
                eCommunicationError = MyBase.writeIDDataAllConnectedControlboxList( _
                                            oCBID, _
                                            aDataWrite, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#Region "Write data to multiple specific connected Controlboxes"

        ''' <summary>
        ''' High-level write of the ID field oCBID to the boxes in lstConnectedControlboxInfo only.
        ''' Errors come back per box through the ByRef dictionary.
        ''' </summary>
        Public Overloads Function writeIDData(ByVal oCCThreadHandling As enCCThreadHandling, _
                                    ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                    ByVal oCBID As enCBIDData, _
                                    ByRef aDataWrite() As Byte, _
                                    Optional ByRef dictConnectedControlboxInfoWithErrors As Dictionary(Of clsConnectedControlboxInfo, enCommunicationErrors) = Nothing) As enCommunicationErrors
            ' Declared outside the lock so it can be returned after the resume.
            Dim eCommunicationError As enCommunicationErrors

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The first argument is a List, so neither writeIDData wrapper here matches.
                eCommunicationError = writeIDData( _
                                            lstConnectedControlboxInfo, _
                                            oCBID, _
                                            aDataWrite, _
                                            dictConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return eCommunicationError
        End Function

#End Region

#End Region

#Region "Read Parametrization info"

        ''' <summary>
        ''' Reads the parametrization info of one given box into strParametrizationUserDateTimeInfo
        ''' and returns True or False instead of an error code.
        ''' </summary>
        Public Overloads Function readParametrizationInfos(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                 ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo, _
                                                 ByRef strParametrizationUserDateTimeInfo As String) As Boolean
            ' Declared outside the lock so it can be returned after the resume.
            Dim bResult As Boolean

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The two-argument wrapper below also has two parameters, but its first is
                ' enCCThreadHandling. A clsConnectedControlboxInfo argument cannot select it, so
                ' this binds to another overload.
                bResult = readParametrizationInfos(oConnectedControlboxInfo, strParametrizationUserDateTimeInfo)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return bResult
        End Function

        ''' <summary>
        ''' Reads parametrization info without naming a box, so the inner call decides which box is
        ''' used.
        ''' </summary>
        Public Overloads Function readParametrizationInfos(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                 ByRef strParametrizationUserDateTimeInfo As String) As Boolean
            ' Declared outside the lock so it can be returned after the resume.
            Dim bResult As Boolean

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' A single String argument does not fit any wrapper here, all of which need at
                ' least two arguments.
                bResult = readParametrizationInfos(strParametrizationUserDateTimeInfo)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return bResult
        End Function

        ''' <summary>
        ''' Reads parametrization info from all connected boxes into a dictionary keyed by box.
        ''' Boxes that failed are reported as a list, not as error codes. That list is ByRef, unlike
        ''' the ID write wrappers, so a list created by the inner call does reach the caller. If it
        ''' is omitted, the list is lost.
        ''' </summary>
        Public Overloads Function readParametrizationInfosAllConnectedControlboxList(ByVal oCCThreadHandling As enCCThreadHandling, _
                                              ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), _
                                              Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Declared outside the lock so it can be returned after the resume.
            Dim bResult As Boolean

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' A single Boolean is returned for the whole set of boxes. Which boxes failed is
                ' visible only through the error list.
                bResult = readParametrizationInfosAllConnectedControlboxList( _
                                            dictParametrizationUserDateTimeInfo, _
                                            lstConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return bResult
        End Function

        ''' <summary>
        ''' Reads parametrization info from the boxes in lstConnectedControlboxInfo only. The result
        ''' and error-list handling are the same as for all connected boxes.
        ''' </summary>
        Public Overloads Function readParametrizationInfos(ByVal oCCThreadHandling As enCCThreadHandling, _
                                                 ByVal lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), _
                                                 ByRef dictParametrizationUserDateTimeInfo As Dictionary(Of clsConnectedControlboxInfo, String), _
                                                 Optional ByRef lstConnectedControlboxInfoWithErrors As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
            ' Declared outside the lock so it can be returned after the resume.
            Dim bResult As Boolean

            '------------------------------------------------------------------------------------
            ' Pause the CCThread during the execution of the function
            pauseCCThreadIfNecessary(oCCThreadHandling)
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Critical region: Only one thread can acquire the lock of the padlock object at a 
            '   time and thus only one thread can execute the critical region at a time. 
            '   Once exited (or at the end of the SyncLock block) it will release the lock, 
            '   allowing another thread to acquire the lock on padlock and then execute the 
            '   critical region
            SyncLock padlock
                ' The first argument is a List, so none of the readParametrizationInfos wrappers
                ' here can be selected.
                bResult = readParametrizationInfos( _
                                            lstConnectedControlboxInfo, _
                                            dictParametrizationUserDateTimeInfo, _
                                            lstConnectedControlboxInfoWithErrors)
            End SyncLock
            '------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------
            ' Resume the CCThread
            resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.Check4Alive)
            '------------------------------------------------------------------------------------

            Return bResult
        End Function


#End Region

    End Class

End Namespace
