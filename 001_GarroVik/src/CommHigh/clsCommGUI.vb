' Wraps the communication base that LockManager returns for a port name with GUI-level operations
' that build, save, parse and upload controller parameter images, and defines the task-flow
' objects that multi-device runs return. Each CommGUI constructor fetches that base and may attach
' comm data, start its check thread or pause it. The image methods then move byte images between
' the base's CommData and its EpromImageHandler. CommTaskControl carries connection options for a
' run, and CommTaskFlow records which boxes succeeded or failed so that callers can chain
' follow-up actions on either group.
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.GUICommunication

Namespace CommHigh
  ''' <summary>
  ''' Every constructor assigns oCommBase first, and all later members depend on it. The variants
  ''' differ only in whether CommData is replaced, whether the check thread is started, and whether
  ''' communication is paused through ThreadHandling.
  ''' </summary>
  Public Class CommGUI
    Inherits CommAbstract(Of CommGUI)

    Public Sub New(sessionData As ISessionData, oCommData As CommData, portName As String, startConnCheckThread As Boolean)
      MyBase.New()

      oCommBase = LockManager.GetLock(portName, sessionData)
      ' After this, image builds and parses on this object read and write the supplied CommData
      ' instead of the one the base held before.
      oCommBase.CommData = oCommData
      ' The connection-check thread is started only on request, so the other constructors leave
      ' its state to the base.
      If startConnCheckThread Then oCommBase.StartCBCheckThread()
    End Sub

    Public Sub New(sessionData As ISessionData, portName As String, startConnCheckThread As Boolean)
      MyBase.New()

      oCommBase = LockManager.GetLock(portName, sessionData)
      If startConnCheckThread Then oCommBase.StartCBCheckThread()
    End Sub

    Public Sub New(sessionData As ISessionData, portName As String)
      MyBase.New()

      oCommBase = LockManager.GetLock(portName, sessionData)
    End Sub

    Public Sub New(portName As String)
      MyBase.New()

      oCommBase = LockManager.GetLock(portName, Nothing)
    End Sub

    Public Sub New(sessionData As ISessionData, portName As String, threadHandling As CommBase.enCCThreadHandling)
      MyBase.New()

      oCommBase = LockManager.GetLock(portName, sessionData)

      Me.ThreadHandling = threadHandling
      ' PAUSE is tested as a flag, so communication is paused even when other enCCThreadHandling
      ' bits are set with it.
      If Me.ThreadHandling.HasFlag(CommBase.enCCThreadHandling.PAUSE) Then Me.Pause_CBCommunication()
    End Sub

    Public Sub New(portName As String, threadHandling As CommBase.enCCThreadHandling)
      MyBase.New()

      oCommBase = LockManager.GetLock(portName, Nothing)

      Me.ThreadHandling = threadHandling
      If Me.ThreadHandling.HasFlag(CommBase.enCCThreadHandling.PAUSE) Then Me.Pause_CBCommunication()
    End Sub

    ''' <summary>
    ''' Gives the generic base this instance, typed as CommGUI.
    ''' </summary>
    Protected Overrides Function Self() As CommGUI
      Return Me
    End Function

    Public Function BuildBinaryImageAndSave(ByVal strPath As String, ByVal oController As IPSCreator, ByVal oFirmwarePlatform As EFirmwareFamily, ByVal oFirmware As clsFirmware) As (enCommunicationErrors, SCommunicationError)
      Dim oRes As (enCommunicationErrors, SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError())

      ' Only the detail error decides the early return. When it reports an error, the build result
      ' is returned unchanged and no file is written.
      oRes = Me.BuildImage(oController, oFirmwarePlatform, oFirmware)
      If oRes.Item2.IsError Then Return oRes
      ' Saves the image that BuildImage has just stored in CommData.EpromImage, so the file
      ' matches this build.
      Return oCommBase.CommData.SaveBinaryImage(strPath)
    End Function

    Public Function BuildImage(ByVal oController As IPSCreator, ByVal oFirmwarePlatform As EFirmwareFamily, ByVal oFirmware As clsFirmware) As (enCommunicationErrors, SCommunicationError)
      ' Builds without comparing the image against a connected box's size.
      Return BuildImage(oController, oFirmwarePlatform, oFirmware, False)
    End Function

    Public Function BuildImage(
                              ByVal oController As IPSCreator,
                              ByVal oFirmwarePlatform As EFirmwareFamily,
                              ByVal oFirmware As clsFirmware,
                              Optional ByVal bCheckSizeToCB As Boolean = False,
                              Optional oConnectedControlboxInfo As clsConnectedControlboxInfo = Nothing) As (enCommunicationErrors, SCommunicationError)
      Dim out_iRequiredBufferSize As Integer = 0
      Dim btEpromImage As Byte() = New Byte() {}

      If Not oCommBase.EpromImageHandler.buildEEPROMImage(oController, oFirmwarePlatform, oFirmware, btEpromImage, True, False, out_iRequiredBufferSize) Then
        ' The sign of the required size chooses the error. For example, -1 gives ER_FOOTER_PSCNOK
        ' with ER_IMAGEBUILD_ERROR, while 0 or any positive count gives ER_DATADOESNOTFITINEPROM.
        If out_iRequiredBufferSize < 0 Then
          Return (enCommunicationErrors.ER_FOOTER_PSCNOK, New SCommunicationError(ECommunicationError.ER_IMAGEBUILD_ERROR))
        Else
          Return (enCommunicationErrors.ER_DATADOESNOTFITINEPROM, New SCommunicationError(ECommunicationError.ER_DATADOESNOTFITINEPROM))
        End If
      Else
        ' The image is stored before the optional size check, so a failed check still leaves the
        ' new image in CommData.
        oCommBase.CommData.EpromImage = btEpromImage
        If bCheckSizeToCB = True Then
          Return CheckEPROMSize(True, oConnectedControlboxInfo)
        Else
          Return (enCommunicationErrors.OK, New SCommunicationError())
        End If
      End If
    End Function

    Public Function ParseImage(ByVal oController As IPSCreator,
                               ByVal oFWPlatform As EFirmwareFamily,
                               Optional ByRef bEpromImage As Byte() = Nothing,
                               Optional ByVal strCustomControlboxName As String = "",
                               Optional ByVal bIgnoreCRCErrors As Boolean = False) As (enCommunicationErrors, SCommunicationError)
      Dim oRes As enCommunicationErrors = enCommunicationErrors.OK
      Dim out_oFirmware As clsFirmware = oCommBase.SessionData.getFirmware
      Dim btEPROMImage As Byte()
      ' A caller-supplied image takes precedence. Otherwise the image currently held in CommData,
      ' such as one left by BuildImage, is parsed. The ByRef argument is only read here.
      If bEpromImage Is Nothing Then
        btEPROMImage = oCommBase.CommData.EpromImage
      Else
        btEPROMImage = bEpromImage
      End If
      Dim oParameterSetCollection As clsParameterSetCollection = Nothing
      ' BasicS and LOGICdrive parse into a newly created collection. LOGICdrive 2.0 first resets the firmware
      ' to a clean PSC and parses into its active collection. Any other family returns before
      ' parsing.
      If oFWPlatform = EFirmwareFamily.BasicSFamily Then
        oParameterSetCollection = oController.createParameterSetCollection(out_oFirmware, oCommBase.SessionData.Customer, False, IChangeLogInterface.enChangeLog.NotChanged)
      ElseIf oFWPlatform = EFirmwareFamily.LOGICdriveFamily Then
        oParameterSetCollection = oController.createParameterSetCollection(out_oFirmware, oCommBase.SessionData.Customer, False, IChangeLogInterface.enChangeLog.NotChanged)
      ElseIf oFWPlatform = EFirmwareFamily.LOGICdrive2_0Family Then
        If oController.createNewCleanPSC(out_oFirmware, False) Then
          oParameterSetCollection = out_oFirmware.ActiveParameterSetCollection
        Else
          Return (enCommunicationErrors.ER_UNKNOWN_ERROR, New SCommunicationError(ECommunicationError.ER_UNDEFINED_ERROR))
        End If
      Else
        Return (enCommunicationErrors.ER_UNKNOWN_ERROR, New SCommunicationError(ECommunicationError.ER_UNDEFINED_ERROR))
      End If

      ' With bIgnoreCRCErrors set, the handler is asked to parse despite checksum mismatches.
      oRes = oCommBase.EpromImageHandler.parseEpromImage(oController,
                                                         oFWPlatform,
                                                         btEPROMImage,
                                                         oParameterSetCollection, bIgnoreCRCErrors)

      ' On a failed parse, the handler's own code is kept in the first item, while the detail is
      ' always ER_PARSE_ERROR.
      If oRes <> enCommunicationErrors.OK Then
        Return (oRes, New SCommunicationError(ECommunicationError.ER_PARSE_ERROR))
      Else
        If oRes = enCommunicationErrors.OK Then
          ' A parse reported as OK that still yields no collection or no set list is turned into
          ' an undefined error before any tooltip or recalculation touches it.
          If oParameterSetCollection Is Nothing OrElse oParameterSetCollection.ParameterSetList Is Nothing Then
            Return (enCommunicationErrors.ER_UNKNOWN_ERROR, New SCommunicationError(ECommunicationError.ER_UNDEFINED_ERROR))
          End If
        End If
        If oRes = enCommunicationErrors.OK Then
          ' One timestamp, in year-month-day 24-hour form, is shared by the collection tooltip and
          ' every set tooltip, so they all show the same upload time.
          Dim oCurrDate As String = Now().ToString("yyyy-MM-dd HH:mm:ss")
          If oFWPlatform = EFirmwareFamily.BasicSFamily Or oFWPlatform = EFirmwareFamily.LOGICdriveFamily Then
            oParameterSetCollection.ToolTip = "PSC uploaded @ " & oCurrDate
            oParameterSetCollection.DisplayedControlboxName = strCustomControlboxName
            ' Parameters are recalculated before limits are checked, so the limit check sees the
            ' values derived from the parsed image.
            oController.calculateAllParameters(out_oFirmware, enNotifyDirection.FW_VALUE_CHANGED, oParameterSetCollection, False, True)
            oController.checkAllLimits(out_oFirmware, oParameterSetCollection, False, False, Nothing)

            ' Each parsed set gets its tooltip and has its rule observers registered before the
            ' collection is handed to the firmware.
            For Each oParameterSet In oParameterSetCollection.ParameterSetList
              oParameterSet.ToolTip = "PS uploaded @ " & oCurrDate
              oController.registerRuleObserverParseRulesLimitation(out_oFirmware, oParameterSet)
            Next

            If oFWPlatform <> EFirmwareFamily.LOGICdrive2_0Family Then
              ' The parsed collection replaces the firmware's current one, and then
              ' setParameterSetCollection is called with 0.
              out_oFirmware.replaceParameterSetcollection(oParameterSetCollection)
            End If
            out_oFirmware.setParameterSetCollection(0)
          ElseIf oFWPlatform = EFirmwareFamily.LOGICdrive2_0Family Then
            oParameterSetCollection.ToolTip = "PSC uploaded @ " & oCurrDate
            ' Nothing is passed here instead of the parsed collection. For LOGICdrive 2.0 the parsed
            ' collection already is the firmware's active one.
            oController.calculateAllParameters(out_oFirmware, enNotifyDirection.FW_VALUE_CHANGED, Nothing, False, True)
            oController.checkAllLimits(out_oFirmware, Nothing, False, False, Nothing)
          End If
        End If
      End If
      ' Both family branches end in success once parsing and the null checks have passed.
      Return (enCommunicationErrors.OK, New SCommunicationError())
    End Function
    Public Function UploadLCLImage(ByVal oController As IPSCreator, Optional ByVal bIgnoreCBSizeCheck As Boolean = False, Optional ByRef flow As CommTaskFlow(Of CommGUI) = Nothing) As CommTaskFlow(Of CommGUI)
      ' Runs the private overload through the base's task-flow executor with a CONNECT request,
      ' passing the controller and size-check flag as one tuple. The resulting flow lists each
      ' box's outcome.
      Return Me.ExecuteTaskFlow_T_None(Of (IPSCreator, Boolean))(AddressOf UploadLCLImage, New CommTaskControl() With {.SendConnect = CommTaskControl.EConnect.CONNECT}, (oController, bIgnoreCBSizeCheck), flow)
    End Function

    Private Function UploadLCLImage(oConnectedControlboxInfo As clsConnectedControlboxInfo, parameter As (IPSCreator, Boolean)) As (enCommunicationErrors, SCommunicationError)
      Dim iTransferedBytes As Integer = 0
      ' Called for one connected box at a time. Its result becomes that box's entry in the flow,
      ' and the transferred byte count stays local.
      Return oCommBase.UploadLCLImage(oConnectedControlboxInfo, iTransferedBytes)
    End Function


    Public Function ParseLCLImage(ByVal oController As IPSCreator,
                                  ByVal oFWPlatform As EFirmwareFamily,
                                  ByVal oFirmware As clsFirmware,
                                  Optional ByRef btLCLImage As Byte() = Nothing) As (enCommunicationErrors, SCommunicationError)
      Dim oRes As enCommunicationErrors = enCommunicationErrors.OK
      Dim out_oFirmware As clsFirmware = oCommBase.SessionData.getFirmware
      Dim btLCLImageParse As Byte()
      ' As in ParseImage, a caller-supplied image wins over the LCL image held in CommData.
      If btLCLImage Is Nothing Then
        btLCLImageParse = oCommBase.CommData.LCLImage
      Else
        btLCLImageParse = btLCLImage
      End If

      ' The handler parses into the firmware the caller passed in, while the recalculation below
      ' walks the active collection of the session's firmware.
      oRes = oCommBase.EpromImageHandler.parseLCLImage(oController,
                                                         oFWPlatform,
                                                         oFirmware,
                                                         btLCLImageParse)

      If oRes = enCommunicationErrors.OK Then
        ' Only on a successful parse, each set in the active collection converts its LCL values
        ' from firmware to PC form.
        For Each oParameterSet As clsParameterSet In out_oFirmware.ActiveParameterSetCollection.ParameterSetList
          oParameterSet.recalculateLCL_FWtoPC(out_oFirmware)
        Next
        Return (enCommunicationErrors.OK, New SCommunicationError())
      Else
        ' The handler's code is kept, and the detail is always ER_LCL_PARSE_ERROR.
        Return (oRes, New SCommunicationError(ECommunicationError.ER_LCL_PARSE_ERROR))
      End If
    End Function

    ''' <summary>
    ''' The size check the P-module build of CommAbstract holds, for the plain build: the box's
    ''' global parameter image size against the size of the image just built.
    ''' </summary>
    Private Function CheckEPROMSize(ByVal bReadEpromSizeFromCB As Boolean,
                                    ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As (enCommunicationErrors, SCommunicationError)
      Dim iEpromSize As Integer = 0
      oCommBase.GetGlobalParameterImageSize(oConnectedControlboxInfo, bReadEpromSizeFromCB, iEpromSize)
      ' The reported size must be positive and equal to the built image size. For example, a box
      ' reporting 4096 with a 4096-byte image passes; 4096 against 2048 fails; a size left at 0
      ' always fails, and the result is COMM_ERR_CANCELLED with ERR_EPROM_SIZE.
      If iEpromSize > 0 AndAlso oCommBase.GetEPROMImageSize = iEpromSize Then
        Return (enCommunicationErrors.OK, New SCommunicationError(0))
      Else
        Return (enCommunicationErrors.COMM_ERR_CANCELLED, New SCommunicationError(ECommunicationError.ERR_EPROM_SIZE))
      End If
    End Function

  End Class

  ''' <summary>
  ''' Options object handed to a task-flow run. UploadLCLImage sets only SendConnect and leaves the
  ''' rest at their defaults.
  ''' </summary>
  Public Class CommTaskControl
    Public Enum EConnect
      NONE
      ISALIVE
      CONNECT
    End Enum


    Public Property SendConnect As EConnect = EConnect.NONE
    Public Property SendIsAlive As Boolean = False
    Public Property FastMode As Boolean = False
    Public Property BreakOnFirstLostDevice As Boolean = False

    ''' <summary>
    ''' Assigning Nothing leaves the enum at its zero value.
    ''' </summary>
    Public Property LimitCBClassesCheck As EDeviceClasses = Nothing

  End Class

  ''' <summary>
  ''' Result record of a multi-device run. Flows link to their predecessor and successor, so chained
  ''' IfSuccessful, IfFailed and Execute calls form a doubly linked sequence.
  ''' </summary>
  Public Class CommTaskFlow(Of T)
    Implements ICloneable

    Public Property CommHandler As T
    Public Property UsedDeviceList As New List(Of clsConnectedControlboxInfo)
    Public ReadOnly Property ErrorDeviceList As List(Of clsConnectedControlboxInfo)
      Get
        ' Builds a new list on every read, so adding to the returned list does not change
        ' ErrorDevices.
        Return ErrorDevices.Select(Function(tuple) tuple.Item3).ToList()
      End Get
    End Property

    Public ReadOnly Property SuccessfulDeviceList As List(Of clsConnectedControlboxInfo)
      Get
        Return SuccessfulDevices.Select(Function(tuple) tuple.Item2).ToList()
      End Get
    End Property

    ''' <summary>
    ''' Every device lands in UsedDeviceList and in exactly one of the two outcome lists, chosen
    ''' only by result being OK. Extra data is kept only for successes.
    ''' </summary>
    Public Sub AddDevice(result As enCommunicationErrors, detailResult As SCommunicationError, device As clsConnectedControlboxInfo, Optional data As Object = Nothing)
      UsedDeviceList.Add(device)
      If result = enCommunicationErrors.OK Then
        SuccessfulDevices.Add((detailResult, device, data))
      Else
        ErrorDevices.Add((result, detailResult, device))
      End If
    End Sub

    ''' <summary>
    ''' Success entries keep the optional payload from AddDevice, while error entries keep the
    ''' top-level result code instead.
    ''' </summary>
    Public Property SuccessfulDevices As New List(Of (SCommunicationError, clsConnectedControlboxInfo, Object))

    Public Property ErrorDevices As New List(Of (enCommunicationErrors, SCommunicationError, clsConnectedControlboxInfo))

    Public Property FlowSuccessPrecessor As CommTaskFlow(Of T)
      Get
        Return precessor
      End Get
      Set(value As CommTaskFlow(Of T))
        precessor = value
        ' Setting a predecessor also points that predecessor's successor back at this flow, which
        ' keeps both links consistent.
        If value IsNot Nothing Then value.FlowSuccessSuccessor = Me
      End Set
    End Property

    Public Property FlowSuccessSuccessor As CommTaskFlow(Of T)

    Public Property OverallResult As (enCommunicationErrors, GarroVik.Communication.Base.DataTypes.SCommunicationError) = (enCommunicationErrors.OK, New SCommunicationError())

    Private precessor As CommTaskFlow(Of T)

    Public Function IfSuccessful(a As Action, Optional ByRef flow As CommTaskFlow(Of T) = Nothing) As CommTaskFlow(Of T)

      ' The new flow starts with empty device lists. Its predecessor is this flow or a shallow
      ' clone of the passed flow, and that clone's successor is then set to the new flow. The
      ' action runs only when this flow recorded no errors.
      Dim currentFlow As New CommTaskFlow(Of T)(CommHandler, If(flow Is Nothing, Me, DirectCast(flow.Clone(), CommTaskFlow(Of T))))
      If IsSuccessFul Then
        a.Invoke()
      End If
      Return currentFlow
    End Function

    Public Function IfFailed(a As Action, Optional ByRef flow As CommTaskFlow(Of T) = Nothing) As CommTaskFlow(Of T)
      ' Mirrors IfSuccessful: the action runs when at least one error was recorded, or when
      ' ErrorDevices is Nothing.
      Dim currentFlow As New CommTaskFlow(Of T)(CommHandler, If(flow Is Nothing, Me, DirectCast(flow.Clone(), CommTaskFlow(Of T))))

      If Not IsSuccessFul Then
        a.Invoke()
      End If
      Return currentFlow
    End Function

    Public Function Execute(successfulDrives As Action, failedDrives As Action, Optional ByRef flow As CommTaskFlow(Of T) = Nothing) As CommTaskFlow(Of T)
      Dim currentFlow As New CommTaskFlow(Of T)(CommHandler, If(flow Is Nothing, Me, DirectCast(flow.Clone(), CommTaskFlow(Of T))))

      ' Both actions run only if the handler is a CommAbstract of T. Each one sees the handler's
      ' selected list narrowed to one outcome group, and both run even if that group is empty. The
      ' handler's previous list is restored afterwards.
      Dim abstractCommandClass = TryCast(CObj(CommHandler), CommAbstract(Of T))
      If abstractCommandClass IsNot Nothing Then
        Dim oldList As List(Of clsConnectedControlboxInfo) = abstractCommandClass.SelectedControlboxList
        abstractCommandClass.SetList(SuccessfulDeviceList)
        successfulDrives.Invoke()
        abstractCommandClass.SetList(ErrorDeviceList)
        failedDrives.Invoke()
        abstractCommandClass.SetList(oldList)
      End If
      Return currentFlow
    End Function

    Private ReadOnly Property IsSuccessFul As Boolean
      Get
        ' A flow with no devices at all counts as successful. If ErrorDevices is Nothing, the
        ' nullable comparison yields Nothing, which reads as False.
        Return ErrorDevices?.Count = 0
      End Get
    End Property


    ''' <summary>
    ''' Constructors are Friend, so flows are created inside this assembly and handed out to
    ''' callers.
    ''' </summary>
    Friend Sub New()

    End Sub

    Friend Sub New(commHandler As T)
      Me.CommHandler = commHandler
    End Sub

    Friend Sub New(commHandler As T, precessor As CommTaskFlow(Of T))
      Me.CommHandler = commHandler
      FlowSuccessPrecessor = precessor
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
      ' MemberwiseClone is shallow, so the clone shares the handler, device lists and links with
      ' the original, and additions through either one show in both.
      Return Me.MemberwiseClone()
    End Function
  End Class

End Namespace
