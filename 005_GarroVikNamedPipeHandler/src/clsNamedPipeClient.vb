' Opens an existing named pipe as a client and exchanges ASCII text over it. Connect opens the
' pipe with CreateFile, retrying while every instance is busy. It wraps the handle in an
' asynchronous FileStream and starts a background thread running Read. Read raises
' eMessageReceivedEvent once for each chunk it reads, until a read returns zero, and then cleans
' up and raises eServerDisconnectedEvent. SendMessage writes on the same stream, and both paths
' use oSafeHandle as a Monitor lock taken with a 50 ms TryEnter. Disconnect, which Dispose calls,
' stops the read thread and closes the stream and the handle.
Imports Microsoft.Win32.SafeHandles
Imports System.Text
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices

Public Class clsNamedPipeClient
    Implements IDisposable

#Region "eMessageReceivedEvent"
    ''' <summary>
    ''' Raised on the read thread, once for each successful read, with whatever bytes that read
    ''' returned (at most 4096), decoded as ASCII.
    ''' </summary>
    Public Delegate Sub dMessageReceivedHandler(ByVal strMessage As String)
    Public Event eMessageReceivedEvent As dMessageReceivedHandler
#End Region

#Region "eServerDisconnectedEvent"
    ''' <summary>
    ''' Raised on the read thread after the stream and handle are already closed, when a read
    ''' returns zero or throws.
    ''' </summary>
    Public Delegate Sub dServerDisconnectedHandler()
    Public Event eServerDisconnectedEvent As dServerDisconnectedHandler
#End Region

    ''' <summary>
    ''' Holds the full pipe path, always with the \\.\pipe\ prefix added by the PipeName setter.
    ''' </summary>
    Private strNamedPipeName As String
    Private oFileStream As FileStream
    ''' <summary>
    ''' Besides being the pipe handle, this object is the lock that guards every use of oFileStream.
    ''' </summary>
    Private oSafeHandle As SafeFileHandle
    Private oReadThread As Thread
    Private bConnected As Boolean
    ''' <summary>
    ''' Read checks this between reads and resets it to False when it starts, so a True set before
    ''' the thread starts has no effect.
    ''' </summary>
    Private bReadThreadExitFlag As Boolean = False
    ''' <summary>
    ''' Leaves PipeName as Nothing, so PipeName must be set before Connect is called.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal strPipeName As String)
        Me.New()
        PipeName = strPipeName
    End Sub

    ''' <summary>
    ''' Passes False, so finalization never calls Disconnect and never closes the stream or the
    ''' handle.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return bConnected
        End Get
    End Property

    Public Property PipeName() As String
        Get
            Return strNamedPipeName
        End Get
        Set(ByVal value As String)
            ' A value of Nothing throws here. A bare name such as "MyPipe" becomes
            ' "\\.\pipe\MyPipe", and a name that already has the prefix is kept as it is.
            If (value.StartsWith("\\.\pipe\") = False) Then
                value = "\\.\pipe\" & value
            End If
            strNamedPipeName = value
        End Set
    End Property

#Region "Connect"
    ''' <summary>
    ''' Returns False on any open failure, on a non-busy error, when waiting for a free instance
    ''' times out, or when the retries run out.
    ''' </summary>
    Public Function Connect() As Boolean

        Dim maxRetryCount As Integer = 0

        Do
            ' Access is GENERIC_READ or GENERIC_WRITE, sharing is none and disposition 3 is
            ' OPEN_EXISTING. The flag &H40000000 is FILE_FLAG_OVERLAPPED, which matches the
            ' isAsync True passed to the FileStream below.
            oSafeHandle = CreateFile(
                strNamedPipeName, &HC0000000UI, 0, IntPtr.Zero, 3, &H40000000, IntPtr.Zero
                )
            If (oSafeHandle.IsInvalid = False) Then Exit Do

            ' Any error other than a busy pipe ends the attempt at once, without waiting.
            If (Marshal.GetLastWin32Error() <> 231) Then Return False     ' Pipe busy

            ' All pipe instances are busy, so wait a limited time.
            If (WaitNamedPipe(strNamedPipeName, (2500)) = False) Then
                Return False
            End If

            ' A busy pipe is tried four times at most, at counts 0, 1, 2 and 3, each followed by a
            ' wait of up to 2.5 s. After the fourth busy result the count reaches 4, the loop
            ' ends, and the check below returns False.
            maxRetryCount = maxRetryCount + 1


        Loop While (maxRetryCount < 4)

        ' The handle can only be invalid here when the loop ended because of the retry limit.
        If (oSafeHandle.IsInvalid = True) Then Return False

        Dim oMonitorResult As Boolean
        Dim oMonitorTimeOut As Integer = 50

        ' If the lock is not taken within 50 ms, the stream is still created; only the
        ' Monitor.Exit is skipped.
        oMonitorResult = Monitor.TryEnter(oSafeHandle, oMonitorTimeOut)
        Try
            ' isAsync True is needed because the handle was opened with the overlapped flag; 4096
            ' is the stream buffer size.
            oFileStream = New FileStream(oSafeHandle, FileAccess.ReadWrite, 4096, True)
        Finally
            If oMonitorResult = True Then Monitor.Exit(oSafeHandle)
        End Try
        bConnected = True

        ' Start a read thread
        oReadThread = New Thread(AddressOf Read)
        ' A background thread does not keep the process alive on its own.
        oReadThread.IsBackground = True
        oReadThread.Name = "NamedPipeClientReadThread"
        oReadThread.Priority = ThreadPriority.AboveNormal
        oReadThread.Start()

        ' Returns the flag rather than True, so if the server closed at once and the read thread
        ' already finished, this can return False.
        Return Connected

    End Function
#End Region

#Region "Disconnect"
    Public Sub Disconnect()

        ' The read loop sees this flag only between reads. A thread blocked inside Read is not
        ' released by it, which is why the Sleep and the Abort follow.
        bReadThreadExitFlag = True
        System.Threading.Thread.Sleep(100)

        If (Not (oReadThread Is Nothing)) Then
            Try
                ' Any exception from Abort is swallowed, including on runtimes that do not support
                ' thread abort.
                oReadThread.Abort()
            Catch ex As Threading.ThreadAbortException
                ' Do nothing
            Catch ex As Exception
                ' Do nothing
            Finally
                oReadThread = Nothing
            End Try
        End If

        bConnected = False

        ' Closing the stream and the handle also ends a read still pending on the read thread.
        CleanUpRessources()

    End Sub
#End Region

#Region "CleanUpRessources"
    ''' <summary>
    ''' Called both from Disconnect and from the read thread when the pipe closes, so it can run
    ''' twice. Each close is wrapped in its own Try, so a failure in one does not skip the other.
    ''' </summary>
    Private Sub CleanUpRessources()

        Dim oMonitorResult As Boolean
        Dim oMonitorTimeOut As Integer = 50

        ' Close namedpipe stream / handle

        Try


            oMonitorResult = Monitor.TryEnter(oSafeHandle, oMonitorTimeOut)
            Try
                If Not oFileStream Is Nothing Then oFileStream.Close()
            Finally
                If oMonitorResult = True Then Monitor.Exit(oSafeHandle)
            End Try
        Catch ex As Exception
            ' Do nothing
        End Try

        Try
            ' The handle is closed after the stream because the stream wraps it.
            If Not oSafeHandle Is Nothing Then oSafeHandle.Close()
        Catch ex As Exception
            ' Do nothing
        End Try

    End Sub
#End Region

#Region "Read"

    ''' <summary>
    ''' Public, but meant as the read thread's body started by Connect; calling it directly blocks
    ''' the caller.
    ''' </summary>
    Public Sub Read()
        ' Create a small read buffer
        Dim oByteBuffer(4096 - 1) As Byte
        Dim bytes_read As Integer
        Dim oASCIIDecoder As New ASCIIEncoding
        Dim oMonitorResult As Boolean
        Dim oMonitorTimeOut As Integer = 50

        bReadThreadExitFlag = False

        While (bReadThreadExitFlag = False)
            bytes_read = 0

            Try
                oMonitorResult = Monitor.TryEnter(oSafeHandle, oMonitorTimeOut)
                Try
                    ' Blocks until data arrives or the pipe ends. A return of zero means the
                    ' server closed its end.
                    bytes_read = oFileStream.Read(oByteBuffer, 0, 4096)
                Finally
                    If oMonitorResult = True Then Monitor.Exit(oSafeHandle)
                End Try
            Catch ex As Exception
                ' Do nothing
            End Try

            ' An exception also leads here, because bytes_read was reset to 0 before the read.
            If bytes_read = 0 Then
                ' An error occured or the pipe has been closed by the remote server
                CleanUpRessources()
                RaiseEvent eServerDisconnectedEvent()
                Exit While
            End If

            ' Something has been read
            RaiseEvent eMessageReceivedEvent(oASCIIDecoder.GetString(oByteBuffer, 0, bytes_read))
            ' Yields briefly between reads after the event handlers return.
            System.Threading.Thread.Sleep(5)

        End While

        ' Reached after a disconnect or after the flag is seen, so Connected turns False without
        ' Disconnect being called.
        bConnected = False

    End Sub
#End Region

#Region "SendMessage"
    ''' <summary>
    ''' If "CTCMD" occurs at index 5 or later, the text before it is dropped and only the text from
    ''' the marker on is sent. For example, "CTCMDaCTCMDb" finds the marker at 6 and sends "CTCMDb".
    ''' Returns False if any step throws, including when Connect was never called.
    ''' </summary>
    Public Function SendMessage(ByVal strMessage As String) As Boolean

        If strMessage.Length >= 5 AndAlso strMessage.IndexOf("CTCMD", 5) > 0 Then

            Dim cachelist As New List(Of String)
            Dim iInd As Integer = strMessage.IndexOf("CTCMD", 5)
            If iInd > 0 Then
                Dim tmpcommand As String = strMessage.Substring(0, iInd)
                cachelist.Add(tmpcommand)
                strMessage = strMessage.Remove(0, iInd)
            End If

        End If

        ' ASCIIEncoding replaces characters outside 0 to 127 with '?'.
        Dim oBufferToSend() As Byte = New ASCIIEncoding().GetBytes(strMessage)
        Dim oMonitorResult As Boolean
        Dim oMonitorTimeOut As Integer = 50


        Try
            oMonitorResult = Monitor.TryEnter(oSafeHandle, oMonitorTimeOut)
            Try
                oFileStream.Write(oBufferToSend, 0, oBufferToSend.Length)
                oFileStream.Flush()
            Finally
                If oMonitorResult = True Then Monitor.Exit(oSafeHandle)
            End Try
        Catch ex As Exception
            ' Do nothing
            Return False
        End Try

        Return True

    End Function
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Only an explicit Dispose disconnects. The finalizer path skips this step.
            If disposing Then Disconnect()
        End If
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
