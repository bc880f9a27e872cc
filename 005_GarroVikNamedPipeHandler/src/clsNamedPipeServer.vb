' Runs a multi-client named-pipe server that exchanges ASCII text. StartServer starts a listener
' thread, which creates a new pipe instance in a loop, waits for a client, and wraps each
' connection in the nested clsNamedPipeClient. The listener stores each client in lstClients and
' starts a read thread for it. Each read thread raises eMessageReceivedEvent with its client until
' a read returns zero, then removes and closes that client. The SendMessage overloads write to one
' client or to all of them, locking on each client with a 50 ms TryEnter. StopServer sets the
' shared exit flag, aborts the listener and calls DisconnectNamedPipe on every stored client.
Imports Microsoft.Win32.SafeHandles
Imports System.Threading
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices


Public Class clsNamedPipeServer
    Implements IDisposable

#Region "eMessageReceivedEvent"
    ''' <summary>
    ''' oClient is the nested connection object, which can be passed back to SendMessage to reply to
    ''' that client. Raised on that client's read thread.
    ''' </summary>
    Public Delegate Sub dMessageReceivedHandler(ByVal oClient As clsNamedPipeClient, ByVal strMessage As String)
    Public Event eMessageReceivedEvent As dMessageReceivedHandler
#End Region

    Private strPipeName As String
    Private oListenerThread As Thread
    Private bServerRunning As Boolean
    ''' <summary>
    ''' Shared by the listener thread, every read thread, both SendMessage overloads and StopServer.
    ''' It is also their lock object, taken with a 50 ms TryEnter; when the lock is not taken, the
    ''' work still runs, only the Exit is skipped.
    ''' </summary>
    Private lstClients As New List(Of clsNamedPipeClient)()
    ''' <summary>
    ''' Read by the listener loop and by every read thread. It is only ever set to True, so after
    ''' StopServer a later StartServer's listener loop exits at once.
    ''' </summary>
    Private bListenerThreadExitFlag As Boolean = False
    Private oPadLock As New Object()

    Public Sub New()
        ' Nothing to do here
    End Sub

    Public Sub New(ByVal strPipeName As String)
        Me.New()
        PipeName = strPipeName
    End Sub

    ''' <summary>
    ''' Unlike the top-level client class, finalization here also runs StopServer through Dispose.
    ''' </summary>
    Protected Overrides Sub Finalize()
        ' Do dispose even in case of finalization
        Dispose()
    End Sub

#Region "Public Properties"

    Public Property PipeName() As String
        Get
            Return strPipeName
        End Get
        Set(ByVal value As String)
            ' Adds the same prefix as the client's PipeName, so both sides can be given the bare
            ' name.
            If (value.StartsWith("\\.\pipe\") = False) Then
                value = "\\.\pipe\" & value

            End If
            strPipeName = value
        End Set
    End Property

    Public ReadOnly Property ServerRunning() As Boolean
        Get
            Return bServerRunning
        End Get
    End Property
#End Region

#Region "StartServer"
    ''' <summary>
    ''' PipeName must be set first.
    ''' </summary>
    Public Sub StartServer()

        ' Start the IO server
        oListenerThread = New Thread(AddressOf ListenForClients)
        oListenerThread.Name = "NamedPipeServerListenForClientsThread"
        oListenerThread.IsBackground = True
        oListenerThread.Priority = ThreadPriority.AboveNormal
        oListenerThread.Start()

        ' Set as soon as the thread starts, so it stays True even if the listener later stops
        ' because CreateNamedPipe or ConnectNamedPipe failed.
        bServerRunning = True

    End Sub
#End Region

#Region "StopServer"
    Public Sub StopServer()

        ' Signal the server and all client threads to quit
        bListenerThreadExitFlag = True

        ' A listener blocked in ConnectNamedPipe does not see the flag, which is why the thread is
        ' then aborted.
        Thread.Sleep(25)

        ' Abort IOServer thread

        Try
            If Not oListenerThread Is Nothing Then
                Try
                    ' Interrupt any IO
                    oListenerThread.Abort()
                Catch ex As Threading.ThreadAbortException
                    ' Do nothing
                Catch ex As Exception
                    ' Do nothing
                Finally
                    oListenerThread = Nothing
                End Try
            End If
        Catch ex As Exception
            ' Already aborted thread - avoid possible crash
        End Try

        ' Disconnect all the clients

        ' Clean up clients
        Dim oLockTaken As Boolean = Monitor.TryEnter(lstClients, 50)
        Try
            ' Read threads also stop at their next loop check because the shared flag is set. Any
            ' exception here, including one from the list changing while it is walked, is
            ' swallowed by the outer Catch.
            For Each oClient As clsNamedPipeClient In lstClients
                If (oClient Is Nothing = False) Then
                    Try
                        ' Disconnect the pipe instance handle.
                        DisconnectNamedPipe(oClient.SafeHandle)
                    Catch ex As Exception
                        ' Do nothing
                    End Try
                End If
            Next
        Catch ex As Exception
            ' Do nothing - just avoid a crash
        Finally
            If (oLockTaken = True) Then Monitor.Exit(lstClients)


            ' Placed in the Finally block, so ServerRunning turns False even when disconnecting
            ' the clients threw.
            bServerRunning = False

        End Try

    End Sub
#End Region

#Region "ListenForClients"

    Private Sub ListenForClients()

        ' Each pass creates one more instance of the same pipe with open mode &H40000003
        ' (PIPE_ACCESS_DUPLEX with FILE_FLAG_OVERLAPPED) and pipe mode 0 (byte stream, blocking).
        ' It allows up to 255 (unlimited) instances, uses 4096-byte buffers and the default
        ' timeout.
        While (bListenerThreadExitFlag = False)
            ' Create a new namedpipe server
            Dim oSafeHandle As SafeFileHandle = CreateNamedPipe(
                strPipeName, &H40000003UI, 0, 255, &H1000, &H1000, 0, IntPtr.Zero
                )

            ' If CreateNamedPipe returned an invalid handle
            ' do not wait for new connections
            If (oSafeHandle.IsInvalid = True) Then
                ' Ends the listener for good; clients already connected keep their read threads.
                Exit While
            End If

            ' If ConnectNamedPipe failed we do not want see another connect atempt of the same kind
            ' 535 (ERROR_PIPE_CONNECTED) means a client attached before the call, which is a success.
            If (ConnectNamedPipe(oSafeHandle, IntPtr.Zero) = 0) AndAlso (Marshal.GetLastWin32Error() <> 535) Then
                ' Closes the instance that no client took before leaving the loop.
                oSafeHandle.Close()
                Exit While
            End If

            ' Create a client object + handle and store it in the clients list
            Dim oClient As New clsNamedPipeClient
            ' Only the handle is set here; the read thread creates the FileStream.
            oClient.SafeHandle = oSafeHandle

            ' Store the new client
            Dim oLockTaken As Boolean = Monitor.TryEnter(lstClients, 50)
            Try
                lstClients.Add(oClient)
            Finally
                If oLockTaken = True Then Monitor.Exit(lstClients)
            End Try

            ' Start server read thread for the newly created client
            Dim oClientReadThread As Thread = New Thread(AddressOf Read)
            oClientReadThread.Name = "NamedPipeServerReadThread Client " & oClient.GetHashCode.ToString
            oClientReadThread.IsBackground = True
            oClientReadThread.Priority = ThreadPriority.AboveNormal
            ' The client is passed as the thread argument, which is why Read takes an Object.
            oClientReadThread.Start(oClient)
            ' Stored so the client's cleanup can abort this thread; it is set only after the
            ' thread has started.
            oClient.ClientThread = oClientReadThread
            Thread.Sleep(5)
        End While

    End Sub
#End Region

#Region "Read"

    ''' <summary>
    ''' Runs once per connected client on its own thread, from stream creation until the client goes
    ''' away or the server stops.
    ''' </summary>
    Private Sub Read(ByVal oClientObject As Object)

        Dim oClient As clsNamedPipeClient = DirectCast(oClientObject, clsNamedPipeClient)
        Dim oBuffer(4096 - 1) As Byte
        Dim bytesRead As Integer
        Dim oASCIIEncoder As New ASCIIEncoding()
        ' Create a new file stream based on the connected local pipe handle
        oClient.FileStream = New FileStream(
            oClient.SafeHandle, FileAccess.ReadWrite, 4096, True
            )

        ' The stream was created on this thread, so a SendMessage that reaches this client before
        ' that finds Nothing, throws inside its Try, and is not counted.
        While (bListenerThreadExitFlag = False)
            ' Read the next block of data from the client -- this is a blocking call
            bytesRead = 0
            Try
                ' Locking on the client object keeps this read and the writes in SendMessage to
                ' this client apart.
                Dim oLockTaken As Boolean = Monitor.TryEnter(oClient, 50)
                Try
                    bytesRead = oClient.FileStream.Read(oBuffer, 0, 4096)
                Finally
                    If oLockTaken = True Then Monitor.Exit(oClient)
                End Try
            Catch ex As Exception
                'Do nothing - just catch possible NullReference here
            End Try

            ' Zero comes from end of stream, meaning the client closed its end, or from a
            ' swallowed exception.
            If (bytesRead = 0) Then
                Exit While
            End If

            ' Notify
            RaiseEvent eMessageReceivedEvent(oClient, oASCIIEncoder.GetString(oBuffer, 0, bytesRead))

            ' Yields briefly between reads after the event handlers return.
            Thread.Sleep(5)

        End While

        ' Remove the server reference to the client as soon as he disconnects
        Dim oLockTaken2 As Boolean = Monitor.TryEnter(lstClients, 50)
        Try
            ' Removing first stops later broadcasts from reaching this client. Close aborts
            ' ClientThread, which is this same thread, so code placed after it may not run; the
            ' Finally still releases the list lock.
            lstClients.Remove(oClient)
            oClient.Close()
        Finally
            If oLockTaken2 = True Then Monitor.Exit(lstClients)
        End Try
    End Sub
#End Region

#Region "SendMessage single client"

    ''' <summary>
    ''' Trims the message at a later "CTCMD" marker in the same way as the client's SendMessage.
    ''' Returns 1 if the write and flush succeed and 0 if either throws.
    ''' </summary>
    Public Function SendMessage(ByVal oClient As clsNamedPipeServer.clsNamedPipeClient, ByVal strMessage As String) As Integer

        If strMessage.Length >= 5 AndAlso strMessage.IndexOf("CTCMD", 5) > 0 Then

            Dim cachelist As New List(Of String)
            Dim iInd As Integer = strMessage.IndexOf("CTCMD", 5)
            If iInd > 0 Then
                Dim tmpcommand As String = strMessage.Substring(0, iInd)
                cachelist.Add(tmpcommand)
                strMessage = strMessage.Remove(0, iInd)
            End If

        End If

        Dim returnvalue As Integer = 0
        ' Characters outside ASCII are sent as '?'.
        Dim oBuffer() As Byte = New ASCIIEncoding().GetBytes(strMessage)
        Try
            Dim oLockTaken As Boolean = Monitor.TryEnter(oClient, 50)
            Try
                oClient.FileStream.Write(oBuffer, 0, oBuffer.Length)
                oClient.FileStream.Flush()
            Finally
                If oLockTaken = True Then Monitor.Exit(oClient)
            End Try
            returnvalue = returnvalue + 1
        Catch ex As Exception
            ' Write error has occurred

        End Try

        Return returnvalue

    End Function
#End Region

#Region "SendMessage all clients"

    ''' <summary>
    ''' Returns the number of clients written without an exception. For example, with three stored
    ''' clients, one of which has no stream yet, it returns 2.
    ''' </summary>
    Public Function SendMessage(ByVal strMessage As String) As Integer

        If strMessage.Length >= 5 AndAlso strMessage.IndexOf("CTCMD", 5) > 0 Then

            Dim cachelist As New List(Of String)
            Dim iInd As Integer = strMessage.IndexOf("CTCMD", 5)
            If iInd > 0 Then
                Dim tmpcommand As String = strMessage.Substring(0, iInd)
                cachelist.Add(tmpcommand)
                strMessage = strMessage.Remove(0, iInd)
            End If

        End If

        Dim returnvalue As Integer = 0
        Dim oBuffer() As Byte = New ASCIIEncoding().GetBytes(strMessage)
        Dim aClients() As clsNamedPipeClient
        Dim oListLockTaken As Boolean = Monitor.TryEnter(lstClients, 50)
        Try
            ' Takes a snapshot, so writes do not hold the list lock and a read thread removing
            ' itself does not disturb the loop.
            aClients = lstClients.ToArray()
        Finally
            If oListLockTaken = True Then Monitor.Exit(lstClients)
        End Try
        For Each oClient As clsNamedPipeClient In aClients
            Try
                Dim oLockTaken As Boolean = Monitor.TryEnter(oClient, 50)
                Try
                    oClient.FileStream.Write(oBuffer, 0, oBuffer.Length)
                    oClient.FileStream.Flush()
                Finally
                    If oLockTaken = True Then Monitor.Exit(oClient)
                End Try
                returnvalue = returnvalue + 1
            Catch ex As Exception
                ' Write error has occurred
            End Try
        Next

        Return returnvalue
    End Function
#End Region

#Region "clsNamedPipeClient"

    ''' <summary>
    ''' Holds one server-side connection: its pipe handle, the stream made on its read thread, and
    ''' that thread. Inside the server, the name clsNamedPipeClient refers to this nested class, not
    ''' to the top-level client class.
    ''' </summary>
    Public Class clsNamedPipeClient
        Implements IDisposable
        Private oSafeHandle As SafeFileHandle
        Private oFileStream As FileStream
        Private oThread As Thread

        Public Property SafeHandle() As SafeFileHandle
            Get
                Return oSafeHandle
            End Get
            Set(ByVal value As SafeFileHandle)
                oSafeHandle = value
            End Set
        End Property

        Public Property FileStream() As FileStream
            Get
                Return oFileStream
            End Get
            Set(ByVal value As FileStream)
                oFileStream = value
            End Set
        End Property

        Public Property ClientThread() As Thread
            Get
                Return oThread
            End Get
            Set(ByVal value As Thread)
                oThread = value
            End Set
        End Property
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The finalizer also runs the full cleanup, including the thread abort.
        ''' </summary>
        Protected Overrides Sub Finalize()
            Dispose()
        End Sub

        ''' <summary>
        ''' The stream is closed before the handle it wraps, and the thread is aborted last; each
        ''' step swallows its own errors.
        ''' </summary>
        Private Sub CleanUpRessources()

            Try
                If Not oFileStream Is Nothing Then oFileStream.Close()
            Catch ex0 As Exception
                ' Do nothing
            End Try

            Try
                If Not oSafeHandle Is Nothing Then oSafeHandle.Close()
            Catch ex1 As Exception
                ' Do nothing
            End Try

            Try
                If Not ClientThread Is Nothing Then ClientThread.Abort()
            Catch ex2 As ThreadAbortException
                ' Do nothing
            Catch ex3 As Exception
                ' Do nothing
            Finally
                ClientThread = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Close does not set disposedValue, so a later Dispose runs the cleanup again.
        ''' </summary>
        Public Sub Close()
            CleanUpRessources()
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                CleanUpRessources()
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
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Runs StopServer only once, whether reached from Dispose or from the finalizer.
        If Not Me.disposedValue Then
            StopServer()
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
