' Builds CommCMD command objects over a CommBase obtained per port from LockManager, and runs a
' control box identification sequence through a chained CommTaskFlow. Constructors choose whether
' to attach CommData, start the connection check thread or pause communication.
' UploadFirstControlboxInfo selects the first box, connects, reads its ID data and flattens it to
' text. It hands the final flow back both as its return value and through its ByRef argument.
Imports System.Threading.Thread
Imports System.Text
Imports GarroVik.Tools.Logging.Methods
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.Global
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.PEAK.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities
Imports GarroVik.Communication.Base.Methods
Imports GarroVik.CBCommunicationDataElement

Namespace CommHigh

    Partial Public Class CommCMD : Inherits CommAbstract(Of CommCMD)


#Region "Public Methods"


        Public Sub New(sessionData As ObjectData.ISessionData, oCommData As CommData, portName As String, startConnCheckThread As Boolean)

            ' The CommBase comes from LockManager keyed by port name and session data. CommData is
            ' assigned on it before the check thread may be started.
            oCommBase = LockManager.GetLock(portName, sessionData)
            oCommBase.CommData = oCommData
            If startConnCheckThread Then oCommBase.StartCBCheckThread()

        End Sub

        Public Sub New(sessionData As ObjectData.ISessionData, portName As String, startConnCheckThread As Boolean)

            oCommBase = LockManager.GetLock(portName, sessionData)
            If startConnCheckThread Then oCommBase.StartCBCheckThread()

        End Sub

        ''' <summary>
        ''' EXPERIMENT FOR A NEW COMMAND BASED COMMUNICATION
        ''' </summary>
        Public Sub New(portName As String)

            ' No session data is passed, and neither CommData nor the check thread is set up here.
            oCommBase = LockManager.GetLock(portName, Nothing)

        End Sub
        Public Sub New(portName As String, oThreadHandling As CommBase.enCCThreadHandling)

            oCommBase = LockManager.GetLock(portName, Nothing)
            ThreadHandling = oThreadHandling
            ' HasFlag triggers the pause for both PAUSE and PAUSEANDRESUME, and the chosen
            ' handling is kept in ThreadHandling.
            If ThreadHandling.HasFlag(CommBase.enCCThreadHandling.PAUSE) Then
                Me.Pause_CBCommunication()
            End If
        End Sub


#End Region

        ''' <summary>
        ''' Returns this instance typed as CommCMD; it is handed to each new CommTaskFlow as its
        ''' owner.
        ''' </summary>
        Protected Overrides Function Self() As CommCMD
            Return Me
        End Function


        Public Function UploadFirstControlboxInfo(ByRef sControlboxInfo As String, Optional lstCBIDFilter As List(Of ECBIDData) = Nothing,
                                                  Optional bCBIDRawHexOutput As Boolean = False, Optional ByRef flow As CommTaskFlow(Of CommCMD) = Nothing) As CommTaskFlow(Of CommCMD)
            Dim oResult As New SCommunicationError(ECommunicationError.SUCCESS)

            sControlboxInfo = ""

            ' The new flow is built from a clone of the incoming flow, or from Nothing when no
            ' flow is passed.
            Dim pFlow As New CommTaskFlow(Of CommCMD)(Me.Self, CType(flow?.Clone(), CommTaskFlow(Of CommCMD)))

            ' SetFirst runs before connecting. Each step takes the flow returned by the previous
            ' one and returns it again.
            SetFirst()
            pFlow = ConnectControlbox(pFlow)
            Dim CBDataSummary As New List(Of (clsConnectedControlboxInfo, List(Of IDataElement)))
            pFlow = GetCBIDData(True, CBDataSummary, False, lstCBIDFilter, pFlow)


            'Create result information
            If pFlow.OverallResult.Item1 = enCommunicationErrors.OK Then
                ' Only the first control box's elements are printed, one "Name,value" line each.
                ' Embedded new lines become tabs so each element stays on a single line.
                If CBDataSummary?.Count >= 1 Then
                    Dim sBuilder As New StringBuilder
                    For Each oCBDataElement As IDataElement In CBDataSummary(0).Item2
                        ' Raw hex mode switches each element to raw hex output and strips all
                        ' spaces from the formatted value.
                        If bCBIDRawHexOutput = True Then
                            oCBDataElement.HexOutput = True
                            oCBDataElement.PrintRawData = True
                            sBuilder.AppendLine(oCBDataElement.Name & "," & oCBDataElement.FormattedValue.Replace(" ", "").Replace(vbNewLine, vbTab))
                        Else
                            sBuilder.AppendLine(oCBDataElement.Name & "," & oCBDataElement.FormattedValue.Replace(vbNewLine, vbTab))
                        End If
                    Next
                    sControlboxInfo = sBuilder.ToString
                End If
            End If

            ' sControlboxInfo stays empty if the overall result is not OK or no data came back.
            flow = pFlow
            Return flow

        End Function

    End Class

End Namespace
