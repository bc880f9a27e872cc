' Part of CommBase holding two value types that describe a connected control box, plus a few
' helpers that act on the first connected control box. SDongleData1 carries dongle identification
' and configuration version data with formatting and comparison helpers. SControlboxIDDataSummary
' gathers parameterization and metadata text for display. The private channel helper and Testwrite
' both write through FirstConnectedControlboxInfo, so that box must be set up before they are
' called. The thread section defines pause/resume flags that CommCMD constructors read, and stops
' the connection check thread when one exists.
Imports System.Text
Imports System.Threading.Tasks
Imports GarroVik.Tools.Logging.Methods
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.Global
Imports GarroVik.Communication.Base.Helpers
Imports GarroVik.Communication.Base.Methods
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.PEAK.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities
Imports GarroVik.Communication.Base.DataTypes.ProductVariant
Imports System.Runtime.CompilerServices
Imports GarroVik.ObjectData.Values.DiagnosisValues
Imports GarroVik.CBCommunicationDataElement

Namespace CommHigh

    Partial Public Class CommBase
        Implements IDisposable

#Region "Properties"

        ''' <summary>
        ''' Fields are public and mutable, and as a Structure it is copied on assignment, so
        ''' changing a copy leaves the original untouched.
        ''' </summary>
        Public Structure SDongleData1
            Public DongleFomat As EDongleFormat
            Public DongleVersion As Integer 'Version of dongle
            Public ValidByte As Byte
            Public InternalProductType As GarroVik.Communication.Base.DataTypes.EInternalProductType
            Public InternalProductVariant As GarroVik.Communication.Base.DataTypes.EInternalProductVariant
            Public DeviceType As GarroVik.Communication.Base.DataTypes.EDevice
            Public ConfigVersion As Version 'This is the dongle specific configuration version, not the FW version
            Public DisplayedControlboxName As String
            Public Branding As GarroVik.ObjectData.enBranding
            Public BuildNr As Integer
            Public FileName As String

            'Data about the metadata in the control's parameterization
            Public ParameterizationInfoUserPC As String
            Public ParameterizationInfoDateTime As String
            Public Const C_DONGLE_PREFIX As String = "DONGLE-"

            'Init
            Public Sub New(bInit As Boolean)
                ' Only bInit True sets starting values. With False, as with the parameterless
                ' default, strings and ConfigVersion stay Nothing and numeric fields stay 0.
                If bInit = True Then
                    DongleFomat = 0
                    DongleVersion = -1
                    ValidByte = 0
                    InternalProductType = -1
                    InternalProductVariant = 0
                    DeviceType = 0
                    ConfigVersion = New Version(0, 0, 0, 0)
                    DisplayedControlboxName = ""
                    Branding = &HFF
                    BuildNr = 0
                    FileName = ""
                    ParameterizationInfoUserPC = ""
                    ParameterizationInfoDateTime = ""
                End If
            End Sub

            Public ReadOnly Property IsValid As Boolean
                Get
                    ' Validity rests only on ValidByte being exactly 1, so any other byte,
                    ' including the initial 0, counts as invalid.
                    Return Me.ValidByte = 1
                End Get
            End Property

            'This is a dongle config version in format XX.XX.XX
            Public ReadOnly Property ConfigVersionString As String
                Get
                    If Me.ConfigVersion IsNot Nothing Then
                        Return Me.ConfigVersion.ToString(3) 'always assume config rev. XX.XX.XX
                    Else
                        Return clsConvert.getParsedVersion("0.0.0", 3).ToString(3)
                    End If
                End Get
            End Property

            'This is a dongle config version in format XX.XX
            Public ReadOnly Property ShortConfigVersionString As String
                Get
                    If Me.ConfigVersion IsNot Nothing Then
                        Return Me.ConfigVersion.ToString(2) 'short strings are used in european demo control as customers work with this information
                    Else
                        Return clsConvert.getParsedVersion("0.0", 2).ToString(2)
                    End If
                End Get
            End Property

            'This is a complete FW version representation in format XX.XX.XX.XXXXX.
            Public ReadOnly Property ComparableFormattedFWRevision As String
                Get
                    If Me.ConfigVersion IsNot Nothing Then
                        Return clsFirmware.getFormattedRevisionString(Me.ConfigVersion)
                    Else
                        Return clsFirmware.getFormattedRevisionString(New Version(0, 0, 0, 0))
                    End If
                End Get
            End Property

            Public Function getConfigVersionDisplayString(Optional strConfigStringPattern As String = "Config-Rev. {0}") As String
                ' With the default pattern, version 1.2.3 yields "Config-Rev. 1.2.3". An empty
                ' pattern returns the bare version string, and so does Nothing, because VB
                ' compares Nothing equal to an empty string.
                If strConfigStringPattern <> "" Then
                    Return String.Format(strConfigStringPattern, Me.ConfigVersionString)
                End If

                Return Me.ConfigVersionString
            End Function

            Public ReadOnly Property HasDisplayedControlboxName As Boolean
                Get
                    ' Trim makes a name made only of spaces count as absent.
                    Return Me.DisplayedControlboxName.Trim <> ""
                End Get
            End Property


            ''' <summary>
            ''' Compares this data against a clsCommunicationBaseHandler.SDongleData value. It
            ''' returns the enum's zero value when everything checked matches, and
            ''' CompareDongleNotEqual otherwise.
            ''' </summary>
            Public Function compareDongleData(oParsedDongleData As clsCommunicationBaseHandler.SDongleData) As enCommunicationErrors
                compareDongleData = 0

                ' The result is not-equal if format, version, product type, device type, branding
                ' or config version differ, or if the displayed names differ. ValidByte,
                ' InternalProductVariant, BuildNr, FileName and the parameterization fields take
                ' no part in the check.
                If Not ((1 <> 0) AndAlso
                       (Me.DongleFomat = oParsedDongleData.DongleFomat) AndAlso
                       (Me.DongleVersion = oParsedDongleData.DongleVersion) AndAlso
                       (Me.InternalProductType = oParsedDongleData.InternalProductType) AndAlso
                       (Me.DeviceType = oParsedDongleData.DeviceType) AndAlso
                       (Me.Branding = oParsedDongleData.Branding) AndAlso
                       Me.ConfigVersion = oParsedDongleData.ConfigVersion) OrElse
                       Me.DisplayedControlboxName <> oParsedDongleData.DisplayedControlboxName Then

                    Return enCommunicationErrors.CompareDongleNotEqual
                End If
            End Function

            Public Function ToFullString() As String
                ' Produces one "label:" plus tabs plus value line per field. The repeat count of
                ' tab characters differs per label.
                Dim oSB As New StringBuilder

                oSB.AppendLine($"DongleFomat:{New String(Chr(&H9), 2)}{Me.DongleFomat.ToString}")
                oSB.AppendLine($"DongleVersion:{New String(Chr(&H9), 2)}{Me.DongleVersion.ToString}")
                oSB.AppendLine($"ValidByte:{New String(Chr(&H9), 2)}{Me.ValidByte.ToString}")
                oSB.AppendLine($"InternalProductType:{New String(Chr(&H9), 1)}{Me.InternalProductType.ToString}")
                ' The variant is rendered through ProductVariant together with the product type,
                ' not by the variant's own ToString.
                oSB.AppendLine($"InternalProductVariant:{New String(Chr(&H9), 1)}{GarroVik.Communication.Base.DataTypes.ProductVariant.GetProductVariantAsString(Me.InternalProductType, Me.InternalProductVariant)}")
                oSB.AppendLine($"DeviceType:{New String(Chr(&H9), 2)}{Me.DeviceType.ToString}")
                ' The null-conditional keeps a missing version from throwing; it prints as an
                ' empty value.
                oSB.AppendLine($"ConfigVersion:{New String(Chr(&H9), 2)}{Me.ConfigVersion?.ToString}")
                oSB.AppendLine($"DisplayedControlboxName:{New String(Chr(&H9), 1)}{Me.DisplayedControlboxName.ToString}")
                oSB.AppendLine($"Branding:{New String(Chr(&H9), 3)}{Me.Branding.ToString}")
                oSB.AppendLine($"BuildNr:{New String(Chr(&H9), 3)}{Me.BuildNr.ToString}")
                oSB.AppendLine($"FileName:{New String(Chr(&H9), 3)}{Me.FileName.ToString}")

                ' A repeat count of 0 adds no tab, so these values follow the colon directly.
                oSB.AppendLine($"ParameterizationInfoUserPC:{New String(Chr(&H9), 0)}{Me.ParameterizationInfoUserPC.ToString}")
                oSB.AppendLine($"ParameterizationInfoDateTime:{New String(Chr(&H9), 0)}{Me.ParameterizationInfoDateTime.ToString}")


                Return oSB.ToString
            End Function

        End Structure

        ''' <summary>
        ''' Holds text read while identifying a control box. ErrorCode decides in ToString whether
        ''' the metadata header and file name are shown.
        ''' </summary>
        Public Structure SControlboxIDDataSummary
            Dim ErrorCode As enCommunicationErrors
            Dim ParametrizationInfo As String
            Dim ProductionData As String
            Dim MDFilename As String
            Dim MDUserChanged As String
            Dim MDDateChanged As String
            Dim MDOriginator As String
            Dim MDDateCreated As String

            'Constructor for old, deprecated CB
            Public Sub New(ByVal oErrorCode As enCommunicationErrors, sParametrizationInfo As String, sProductionData As String, sMDFilename As String, sMDUserChanged As String, sMDDateChanged As String, sMDOriginator As String, sMDDateCreated As String)
                ErrorCode = oErrorCode
                ParametrizationInfo = sParametrizationInfo
                ProductionData = sProductionData
                MDFilename = sMDFilename
                MDUserChanged = sMDUserChanged
                MDDateChanged = sMDDateChanged
                MDOriginator = sMDOriginator
                MDDateCreated = sMDDateCreated
            End Sub

            'Constructor for V2 in which production data is not available
            Public Sub New(ByVal oErrorCode As enCommunicationErrors, sParametrizationInfo As String, sMDFilename As String, sMDUserChanged As String, sMDDateChanged As String, sMDOriginator As String, sMDDateCreated As String)
                ' ProductionData gets an empty string because this form of the constructor
                ' supplies none.
                ErrorCode = oErrorCode
                ParametrizationInfo = sParametrizationInfo
                ProductionData = ""
                MDFilename = sMDFilename
                MDUserChanged = sMDUserChanged
                MDDateChanged = sMDDateChanged
                MDOriginator = sMDOriginator
                MDDateCreated = sMDDateCreated
            End Sub


            Public Overrides Function ToString() As String
                Dim strBuild As New StringBuilder

                strBuild.AppendLine("ParameterizationInfo:" & vbTab & Me.ParametrizationInfo)
                strBuild.AppendLine("ProductionData:" & New String(Chr(&H9), 2) & Me.ProductionData)
                ' Only an OK ErrorCode prints the metadata header and parameter file name;
                ' otherwise one fixed error line replaces both. The creator and change lines below
                ' are printed in either case.
                If Me.ErrorCode = enCommunicationErrors.OK Then
                    strBuild.AppendLine("Metadata:")
                    strBuild.AppendLine("Parameterfile:" & New String(Chr(&H9), 2) & Me.MDFilename)
                Else 'Error on getting metadata
                    strBuild.AppendLine("Metadata:" & vbTab & "Error uploading metadata")
                End If
                strBuild.AppendLine("Created (User):" & New String(Chr(&H9), 2) & Me.MDOriginator)
                strBuild.AppendLine("Created (Date):" & New String(Chr(&H9), 2) & Me.MDDateCreated)
                strBuild.AppendLine("Last Change (User):" & New String(Chr(&H9), 2) & Me.MDUserChanged)
                strBuild.AppendLine("Last Change (Date):" & New String(Chr(&H9), 2) & Me.MDDateChanged)

                Return strBuild.ToString
            End Function

        End Structure

#End Region

#Region "Private Methods"

        ''' <param name="bSet">set: default = valve to close; reset: default = valve to open</param>
        Private Function setRelaisAndMosfetChannelPin(bSet As Boolean, oRelaisAndMosfetAddresses As CommData.SRelaisAndMosfetAddresses) As (enCommunicationErrors, SCommunicationError)

            ' Each write below except the reset writes replaces this value, so the caller gets
            ' the result of the last non-reset write made.
            Dim oResult = (enCommunicationErrors.OK, New SCommunicationError(Communication.Base.DataTypes.ECommunicationError.SUCCESS))

            ' Defaults match the reset case. bSet chooses between driving (PWM 32768, direction
            ' UP, measurement enable 255) and idle (PWM 0, direction NONE, enable 0).
            Dim CurrentPWMValue As Int32 = 0
            Dim CurrentMotDirection As CommData.SRelaisAndMosfetAddresses.enDrivingDirection = CommData.SRelaisAndMosfetAddresses.enDrivingDirection.NONE
            Dim bCurrentMotEnableMeasurement As Byte = 0
            If bSet = True Then
                ' 32768 (hex 8000) is written below as a two-byte value through
                ' convertInteger2ByteArray, which fits since two bytes hold up to 65535.
                CurrentPWMValue = 32768
                CurrentMotDirection = CommData.SRelaisAndMosfetAddresses.enDrivingDirection.UP
                bCurrentMotEnableMeasurement = 255
            Else
                CurrentPWMValue = 0
                CurrentMotDirection = CommData.SRelaisAndMosfetAddresses.enDrivingDirection.NONE
                bCurrentMotEnableMeasurement = 0
            End If


            '"Motor_En_Out" and then "Read Current" enables the measurement of the current
            oResult = WriteData(Me.FirstConnectedControlboxInfo, (EDataLocation.eDL_RAM, bCurrentMotEnableMeasurement, oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress)) 'VERY IMPORTANT

            ' Writes run in a fixed order: measurement enable, then direction, then PWM. Each runs
            ' only if the previous one succeeded, so PWM is written only after enable and
            ' direction both took effect.
            If oResult.Item2.IsError = False Then
                'IF we can control motor direction (new HH CB) then set it accordingly, otherwise we must set the motor direction in the CB parameters before calling this method
                oResult = WriteData(Me.FirstConnectedControlboxInfo, (EDataLocation.eDL_RAM, CType(CurrentMotDirection, Byte), oRelaisAndMosfetAddresses.DirectionAddress)) 'MOT_DIR_OUT

                If oResult.Item2.IsError = False Then
                    oResult = WriteData(Me.FirstConnectedControlboxInfo, (EDataLocation.eDL_RAM, clsConvert.convertInteger2ByteArray(CurrentPWMValue, 2), oRelaisAndMosfetAddresses.PWMAddress)) 'MOT_PWM_OUT
                Else
                    ' After a failed direction write the direction is set back to NONE. This
                    ' write's result is discarded, so the caller still sees the direction failure.
                    WriteData(Me.FirstConnectedControlboxInfo, (EDataLocation.eDL_RAM, CType(CommData.SRelaisAndMosfetAddresses.enDrivingDirection.NONE, Byte), oRelaisAndMosfetAddresses.DirectionAddress)) 'Reset MOT_DIR_OUT
                End If
            Else
                'Reset bit if EnableMotCurrentMeasurementAddress cann´ be set
                WriteData(Me.FirstConnectedControlboxInfo, (EDataLocation.eDL_RAM, CType(0, Byte), oRelaisAndMosfetAddresses.EnableMotCurrentMeasurementAddress))
            End If

            ' If the first write fails, the method tries to clear the enable byte to 0 and ignores
            ' that outcome, returning the original enable failure. For example, a failed direction
            ' write returns with Item2.IsError True, and no PWM write happens.
            Return oResult

        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Communication Test methods
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function Testwrite(ByVal iEepromaddress As Integer, ByVal btData As Byte) As Communication.Base.DataTypes.SCommunicationError
            ' The Synchronized attribute locks on the instance, so concurrent Testwrite calls run
            ' one at a time. If the control box is not initialized, nothing is written and SUCCESS
            ' is returned.
            Dim oResult = New Communication.Base.DataTypes.SCommunicationError(DataTypes.ECommunicationError.SUCCESS)

            If Me.FirstConnectedControlboxInfo.IsControlboxInitialized = True Then
                ' A one-element array carries the single byte, matching the length argument 1
                ' passed to Write.
                Dim ar(0) As Byte
                ar(0) = btData

                oResult = Me.FirstConnectedControlboxInfo.Controlbox.Write(ar, iEepromaddress, 1)
            End If

            Return oResult
        End Function

        'There might be an error "field not set" and this might not be an error for every control box.
        'In this case the error can be ignored. This is handled for the APCB in this sub.
        Private Function CheckErrorForLL_FieldNotSetError(oCB As GarroVik.Communication.Base.CB.ControlBox, iRetVal As GarroVik.Communication.Base.DataTypes.SCommunicationError) As Boolean
            Dim bLL_FieldNotSet As Boolean = False
            ' Only an ACB2000 device with an error result whose code is -28666 returns True. Any
            ' other device, a non-error result or any other code returns False.
            If oCB.ControlboxVersionInfo.DeviceClass = EDevice.ACB2000 AndAlso iRetVal.IsError = True AndAlso iRetVal.ErrorCode = -28666 Then
                bLL_FieldNotSet = True
            End If
            Return bLL_FieldNotSet
        End Function

#End Region


#Region "CBCommunicationThreadMgnt"

        ''' <summary>
        ''' Flags lets values combine: PAUSEANDRESUME is PAUSE Or RESUME (1 Or 2 = 3), so
        ''' HasFlag(PAUSE) is true for both PAUSE and PAUSEANDRESUME.
        ''' </summary>
        <Flags()>
        Public Enum enCCThreadHandling
            NONE = &H0
            PAUSE = &H1
            [RESUME] = &H2
            PAUSEANDRESUME = &H3
        End Enum

        Public Async Function StopCBCheckThread() As Task

            If Me.HasCCThread Then 'Check if we have a ConnectionCheckThread to stop, we might be in unit tests
                ' The stop call runs on a pool thread so the caller is not blocked. Awaiting the
                ' empty ContinueWith continuation, rather than the stop task itself, means an
                ' exception thrown while stopping is not rethrown here.
                Await Task.Run(Sub() Me.ConnectionCheckThread.stopCBCheckThread()).ContinueWith(Sub(t)
                                                                                                End Sub)
                Await Task.Delay(0)
            End If

        End Function

#End Region


    End Class

End Namespace
