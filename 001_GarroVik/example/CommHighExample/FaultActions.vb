' Actions of the example: the box's fault memory and the diagnosis data.
Imports GarroVik.CommHigh
Imports GarroVik.CBCommunicationDataElement

Public Module FaultActions

    ''' <summary>faults: detect, connect, read the fault log (all entries), clear it, read it again.</summary>
    Public Sub FaultsAction()
        Box?.Tick()
        If Not DetectAndConnect(DeviceClasses()) Then Return
        PrintFaults()
        Show("clear fault memory", Cmd.SetFirst().ClearFaultMemory().OverallResult.Item1)
        PrintFaults()
    End Sub

    Private Sub PrintFaults()
        Dim lstEntries As List(Of IDataElement) = Nothing
        Show("fault entries", Cmd.SetFirst().GetFaultEntriesData(True, lstEntries, True).OverallResult.Item1)
        For Each oEntry As IFaultElement In lstEntries
            Console.WriteLine("  " & If(oEntry.FaultNum < 0, oEntry.FormatPattern, "fault " & oEntry.FaultNum & " (" & oEntry.VisibleFault & "), " & oEntry.LoggedFaultsSinceClear & " logged since clear"))
        Next
    End Sub

    ''' <summary>diagnosis: the command handler generation (clsCommHigh) detects the box, uploads its
    ''' images, ID data and fault log into a diagnosis data file, saves it (LDD) and clears the fault memory.</summary>
    Public Sub DiagnosisAction()
        Box?.Tick()
        Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
        oHandler.setCOMPort(Port)
        Try
            If Not Show("detect", oHandler.initControlboxOpenPort()) Then Return
            Dim oDiagnosis As GarroVik.ObjectData.clsDiagnosisDataFile = Nothing
            If Show("diagnosis data", oHandler.uploadAndGenerateDiagnosisData(Nothing, oDiagnosis)) Then
                Console.WriteLine("  image " & oDiagnosis.BinaryImage.Length & " bytes, ID items " & oDiagnosis.DiagnosisCBInfoDataList.Count & ", faults " & oDiagnosis.DiagnosisFaultsDataList.Count & ", production data " & oDiagnosis.ProductionRawData)
                Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "diagnosis.ldd")
                Show("save " & strFile, Cmd.CommHandler.CommData.SaveLDDDiagnosisFile(strFile, oDiagnosis).Item1)
            End If
            Show("clear fault memory", oHandler.clearFaultMemory())
        Finally
            oHandler.disconnectControlbox(True)
        End Try
    End Sub

End Module
