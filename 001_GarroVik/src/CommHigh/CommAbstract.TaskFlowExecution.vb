' Runs one command against every selected control box and gathers each box's outcome into a new
' CommTaskFlow. Each execution method follows the same path. It builds a flow from a clone of the
' incoming flow, or from Nothing, and keeps a MulticastCBContainer open over the selected boxes
' while it loops. For each box it optionally connects to or probes the box, calls the command and
' records the result with AddDevice. It then stores an overall result and returns the new flow
' both as the function value and through the ByRef flow argument. The variants differ only in the
' command's shape, and a separate method stops the check thread of oCommBase when there is one.
Imports System.Runtime.CompilerServices
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.Dali
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.CB.ControlBox.Serialisation

Namespace CommHigh
Partial Public MustInherit Class CommAbstract(Of X)
    Implements IDisposable

#Region "Delegate Functions"

    ''' <summary>
    ''' Shape for commands that take no extra input and hand their read result back through the
    ''' ByRef data argument, next to the error code and error detail.
    ''' </summary>
    Public Delegate Function CommandDelegateSimple(Of V)(ByVal info As clsConnectedControlboxInfo, ByRef data As V) _
        As ValueTuple(Of enCommunicationErrors, SCommunicationError)

    ''' <summary>
    ''' Shape for read commands: o is the input sent to the box and data receives the box's answer
    ''' by reference.
    ''' </summary>
    Public Delegate Function CommandDelegateRead(Of T, V)(ByVal info As clsConnectedControlboxInfo, ByVal o As T, ByRef data As V) _
        As ValueTuple(Of enCommunicationErrors, SCommunicationError)


    ''' <summary>
    ''' Shape for write commands: both o and data go in by value, so the error tuple is the only
    ''' thing coming back.
    ''' </summary>
    Public Delegate Function CommandDelegateWrite(Of T, U)(ByVal info As clsConnectedControlboxInfo, ByVal o As T, ByVal data As U) _
        As ValueTuple(Of enCommunicationErrors, SCommunicationError)

#End Region

#Region "Special Execution Functions"

    ''' <summary>
    ''' Executes the Command and creates a CommTaskFlow in the overallflow.
    ''' </summary>
    ''' <remarks>Calls IsAlive, connects if requested</remarks>
    Protected Function ExecuteTaskFlow_T_None(Of T)(ByVal command As Func(Of clsConnectedControlboxInfo, T,
                                                                       ValueTuple(Of enCommunicationErrors, SCommunicationError)),
                                                              ByVal taskControl As CommTaskControl, Optional ByVal param As T = Nothing,
                                                    Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' err starts as OK and is overwritten by each failing box, so it ends up holding the last
        ' failure in list order. For example, if box A fails, B succeeds and C fails, err holds
        ' C's error; if none fail, or no box is selected, it stays OK.
        Dim err As ValueTuple(Of enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        ' The previous flow is passed to the new one through its Clone rather than as the object
        ' itself; with no previous flow, Nothing is passed.
        Dim task As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone()))

        ' The container is built from the same SelectedControlboxList that the loop walks, and the
        ' Using block disposes it when the loop ends, including when a command throws.
        Using MulticastContainer = New MulticastCBContainer(SelectedControlboxList.Select(Function(item) item.Controlbox).ToList)
            For Each o As clsConnectedControlboxInfo In Me.SelectedControlboxList
                ' With CONNECT the box is connected through oCommBase first, and with ISALIVE it
                ' is only probed; any other setting sends the command directly. Neither call's
                ' outcome is checked, so only the command result is recorded.
                If (taskControl.SendConnect = CommTaskControl.EConnect.CONNECT) Then
                    Me.oCommBase.ConnectControlbox(o)
                ElseIf (taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE) Then
                    o.Controlbox.IsAlive()
                End If

                ' param defaults to Nothing, so when the caller omits it, a command with a
                ' reference-type T receives Nothing.
                Dim result = command(o, param)
                ' Commands of this shape return no data, so Nothing is recorded as the device's
                ' data.
                task.AddDevice(result.Item1, result.Item2, o, Nothing)
                If result.Item1 <> enCommunicationErrors.OK Then
                    err = result
                End If
            Next
        End Using

        task.OverallResult = err

        ' The caller's flow variable is replaced by the new task, so passing it to the next call
        ' makes this flow the predecessor that gets cloned there.
        flow = task
        Return task
    End Function


    ''' <summary>
    ''' Executes the Command and creates a CommTaskFlow in the overallflow.
    ''' </summary>
    ''' <remarks>Calls IsAlive, connects if requested</remarks>
    Protected Function ExecuteTaskFlow_TU_None(Of T, U)(ByVal command As Func(Of clsConnectedControlboxInfo, T, U,
                                                                       ValueTuple(Of enCommunicationErrors, SCommunicationError)),
                                                              ByVal taskControl As CommTaskControl, ByVal value As U, Optional ByVal param As T = Nothing,
                                                      Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim err As ValueTuple(Of enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        Dim task As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone()))

        Using MulticastContainer = New MulticastCBContainer(SelectedControlboxList.Select(Function(item) item.Controlbox).ToList)
            For Each o As clsConnectedControlboxInfo In Me.SelectedControlboxList
                If (taskControl.SendConnect = CommTaskControl.EConnect.CONNECT) Then
                    Me.oCommBase.ConnectControlbox(o)
                ElseIf (taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE) Then
                    o.Controlbox.IsAlive()
                End If

                ' The command is called as (box, param, value), even though the method takes value
                ' before param.
                Dim result = command(o, param, value)
                task.AddDevice(result.Item1, result.Item2, o, Nothing)
                If result.Item1 <> enCommunicationErrors.OK Then
                    err = result
                End If
            Next
        End Using

        task.OverallResult = err

        flow = task
        Return task
    End Function

#End Region

#Region "Run Command as Task"

    ''' <summary>
    ''' Reads from every selected box without a parameter. Each box's output is paired with its box
    ''' in data, in the order of SelectedControlboxList. data is always replaced by a new list, so
    ''' anything the caller had in it is dropped; with no selected boxes it comes back empty and the
    ''' result is OK.
    ''' </summary>
    Protected Function ExecuteTaskFlow_None_VList(Of V)(ByVal command As CommandDelegateSimple(Of V),
                                                            ByVal taskControl As CommTaskControl, ByRef data As List(Of (clsConnectedControlboxInfo, V)),
                                                        Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim err As ValueTuple(Of enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        Dim task As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone()))

        Dim values As V = Nothing
        data = New List(Of (clsConnectedControlboxInfo, V))

        Using MulticastContainer = New MulticastCBContainer(SelectedControlboxList.Select(Function(item) item.Controlbox).ToList)
            For Each o As clsConnectedControlboxInfo In Me.SelectedControlboxList
                If (taskControl.SendConnect = CommTaskControl.EConnect.CONNECT) Then
                    Me.oCommBase.ConnectControlbox(o)
                ElseIf (taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE) Then
                    o.Controlbox.IsAlive()
                End If

                ' values is declared once, outside the loop, reset for each box and passed ByRef.
                ' Whatever the command leaves in it is what gets recorded for this box.
                values = Nothing
                Dim result = command(o, values)
                ' The same value is stored in the list and passed to AddDevice, so for a reference
                ' type V both hold the same object.
                data.Add((o, values))
                task.AddDevice(result.Item1, result.Item2, o, values)
                If result.Item1 <> enCommunicationErrors.OK Then
                    err = result
                End If
            Next
        End Using

        task.OverallResult = err

        flow = task
        Return task
    End Function


    ''' <summary>
    ''' Same as the parameterless read, except that o is passed unchanged to the command for every
    ''' box.
    ''' </summary>
    Protected Function ExecuteTaskFlow_T_VList(Of T, V)(ByVal command As CommandDelegateRead(Of T, V), ByVal taskControl As CommTaskControl, ByVal o As T,
                                                              ByRef data As List(Of (clsConnectedControlboxInfo, V)),
                                                        Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim err As ValueTuple(Of enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        Dim task As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone()))

        Dim values As V = Nothing
        data = New List(Of (clsConnectedControlboxInfo, V))

        Using MulticastContainer = New MulticastCBContainer(SelectedControlboxList.Select(Function(item) item.Controlbox).ToList)
            For Each info As clsConnectedControlboxInfo In Me.SelectedControlboxList
                If (taskControl.SendConnect = CommTaskControl.EConnect.CONNECT) Then
                    Me.oCommBase.ConnectControlbox(info)
                ElseIf (taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE) Then
                    info.Controlbox.IsAlive()
                End If

                ' Resetting before each call means a command that never assigns data records
                ' Nothing instead of the previous box's value.
                values = Nothing
                Dim result = command(info, o, values)
                data.Add((info, values))
                task.AddDevice(result.Item1, result.Item2, info, values)
                If result.Item1 <> enCommunicationErrors.OK Then
                    err = result
                End If
            Next
        End Using

        task.OverallResult = err

        flow = task
        Return task
    End Function


    ''' <summary>
    ''' Overload of ExecuteTaskFlow_TU_None told apart by its CommandDelegateWrite parameter. Here o
    ''' and data are required and come before taskControl, and the same pair is sent to every box.
    ''' </summary>
    Protected Function ExecuteTaskFlow_TU_None(Of T, U)(ByVal command As CommandDelegateWrite(Of T, U), ByVal o As T, ByVal data As U,
                                                        ByVal taskControl As CommTaskControl,
                                                        Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim err As ValueTuple(Of enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError)
        Dim task As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone()))

        Using MulticastContainer = New MulticastCBContainer(SelectedControlboxList.Select(Function(item) item.Controlbox).ToList)
            For Each info As clsConnectedControlboxInfo In Me.SelectedControlboxList
                If (taskControl.SendConnect = CommTaskControl.EConnect.CONNECT) Then
                    Me.oCommBase.ConnectControlbox(info)
                ElseIf (taskControl.SendConnect = CommTaskControl.EConnect.ISALIVE) Then
                    info.Controlbox.IsAlive()
                End If

                Dim result = command(info, o, data)
                ' A write returns nothing, so Nothing is recorded as the device's data.
                task.AddDevice(result.Item1, result.Item2, info, Nothing)
                If result.Item1 <> enCommunicationErrors.OK Then
                    err = result
                End If
            Next
        End Using

        task.OverallResult = err

        flow = task
        Return task
    End Function


#End Region

#Region "CB Check Task"

    ''' <summary>
    ''' Stops commBase CBCheck Thread.
    ''' </summary>
    Public Overridable Async Function StopCBCheckThread() As Task

        ' With no commBase there is no thread to stop, so the task completes at once.
        If Me.oCommBase Is Nothing Then Exit Function
        ' Any exception from stopping the thread reaches the awaiting caller.
        Await Me.oCommBase.StopCBCheckThread()

    End Function

#End Region

End Class
End Namespace
