Imports ControlBoxSim
Imports GarroVik.CommHigh
Imports GarroVik.ObjectData
Imports GarroVik.CBCommunicationDataElement
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' The fault memory of the simulated box on LIN1 (its fault log holds faults 10 and 13): read
''' through CommCMD (CommBase's fault entry read, the box info's fault parser), cleared, and put
''' into the diagnosis data of the command handler generation (clsCommHigh's CMD handler).
''' </summary>
Public Class FaultMemoryTests : Implements IDisposable

    Private ReadOnly oBox As New SimControlBox(0, &H11223344UI)

    Public Sub New()
        SimLinBus.Attach(oBox)
        ' a box that has run a while: its operation time (ID OPERATION_TIME) counts
        oBox.Tick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SimLinBus.Attach()
        ' later users of the port get a CommBase with their own session, not this test's (security role)
        LockManager.RemoveLock("LIN1", Nothing)
    End Sub

    Private Shared Function Connected(oSession As GarroVik.clsSessionData) As CommCMD
        ' the port's CommBase keeps the session it was made with: a new one for this session
        LockManager.RemoveLock("LIN1", Nothing)
        Dim oCmd As New CommCMD(oSession, "LIN1", False)
        Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ConnectControlbox().OverallResult.Item1)
        Return oCmd
    End Function

    <Fact>
    Public Sub FaultLogIsReadAndCleared()
        Dim oCmd = Connected(New GarroVik.clsSessionData())
        Try
            Dim lstEntries As List(Of IDataElement) = Nothing
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().GetFaultEntriesData(True, lstEntries, True).OverallResult.Item1)
            Dim lstFaults = lstEntries.Cast(Of IFaultElement)().ToList()
            Assert.Equal({10, 13}, lstFaults.Select(Function(f) f.FaultNum))
            Assert.All(lstFaults, Sub(f) Assert.Equal(2, f.LoggedFaultsSinceClear))

            Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ClearFaultMemory().OverallResult.Item1)
            Assert.Empty(oBox.FaultLog)
            oCmd.SetFirst().GetFaultEntriesData(True, lstEntries, True)
            Assert.Contains("No faults logged!", lstEntries.Single().FormatPattern)
        Finally
            oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Try
    End Sub

    <Fact>
    Public Sub CustomersSeeOnlyTheFaultsMeantForThem()
        Dim oSession As New GarroVik.clsSessionData()
        Dim oCmd = Connected(oSession)
        Try
            Dim lstEntries As List(Of IDataElement) = Nothing
            oCmd.SetFirst().GetFaultEntriesData(True, lstEntries)
            Assert.Equal(lstEntries.Count, lstEntries.Where(Function(e) e.IsVisibleByCustomer).Count())
            Dim iCustomer = lstEntries.Count
            oSession.SecurityRoles = New List(Of clsSecurityrole) From {New clsSecurityrole With {.ID = 1, .LD = True, .LDLevel = 3, .UserPwd = GarroVik.Tools2.Utilities.clsCryptor.getMD5Hash("ld")}}
            Assert.True(oSession.setSecurityRoleFromPassPhrase("ld"))
            oCmd.SetFirst().GetFaultEntriesData(True, lstEntries)
            Assert.Equal(2, lstEntries.Count)
            Assert.True(iCustomer < 2)
        Finally
            oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Try
    End Sub

    <Fact>
    Public Sub CommandHandlerClearsTheFaultMemory()
        Dim oHandler = New clsCommHigh(New GarroVik.clsSessionData()).CommunicationCMDHandler
        oHandler.setCOMPort("LIN1")
        Try
            Assert.True(oHandler.initControlboxOpenPort())
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.clearFaultMemory())
            Assert.Empty(oBox.FaultLog)
            Assert.Equal(0, oBox.TotalFaultsSinceClear)
        Finally
            oHandler.disconnectControlbox(True)
        End Try
    End Sub

End Class
