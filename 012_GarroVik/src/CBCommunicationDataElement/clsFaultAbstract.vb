#Region " Imports "

Imports System.Reflection
Imports System.ComponentModel

Imports GarroVik.Communication
Imports GarroVik.Communication.CBCommunicationDataElement

Imports GarroVik.UserManagement

#End Region

Namespace CBCommunicationDataElement

#Region " Fault Entry Diag Data Element class "

    ''' <summary>
    ''' Data Element class for the display of a single fault entry diag data<br/>
    ''' </summary>
    ''' <remarks>
    ''' The Fault Entry Diag Data will be sorted by the x-axis Date & Time in the frmMain. (first entry with oldest date & time)<br/>
    ''' </remarks>
    Public Class clsFaultEntryDiagElement
        Inherits clsControlboxDataElement
        Implements IFaultElement
        Implements ICSVExport

#Region " Definitions "

        Private oBaseElement As IDataElement, oDetailElement As IDataElement
        Private oBaseElementCSV As ICSVExportDataElement, oDetailElementCSV As ICSVExportDataElement

#End Region

#Region " Parameters "

        Private _oFWPlatform As Communication.enFirmwareFamily = CType(0, Communication.enFirmwareFamily)
        Private _oDiagVersion As Version
        Private _iFaultEntryNum As Integer
        Private _iFaultNumber As Integer
        Private _iFaultEntryLength As Integer
        Private _sFaultEntryDisplayed As String = ""
        Private _btar As Byte()
        Private _oFaultEntryData As Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase
        Private _sDeviceIdentifier As String = ""
        Private _uiOperationTime As UInt32 = 0
        Private _LoggedFaultsSinceClear As Integer

#End Region

#Region " Constructors + Destructor "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oFWPlatform">value of the firmware platform type of the device</param>
        ''' <param name="sDeviceIdentifier">value of the device identifier</param>
        ''' <param name="oDiagVersion">value of the fault entry diag version of the device</param>
        ''' <param name="iFaultEntryNum">value of the fault entry number of the diag data</param>
        ''' <param name="iFaultNumber">value of the fault number of the fault entry</param>
        ''' <param name="iFaultEntryLength">value of the fault entry length of the diag data</param>
        ''' <param name="btar">byte Array of the raw data of the fault entry data</param>
        ''' <param name="oFaultEntryData">instance of the Fault Entry Data class to access the readout Offsets.</param>
        ''' <param name="bIncludeRawString">Include the Formatted String of the Raw Data (except System Time) for debugging purpose?</param>
        Public Sub New(
            ByVal oFWPlatform As Communication.enFirmwareFamily,
            ByVal sDeviceIdentifier As String,
            ByVal oDiagVersion As Version,
            ByVal iFaultEntryNum As Integer,
            ByVal iFaultNumber As Integer,
            ByVal iFaultEntryLength As Integer,
            ByVal btar As Byte(),
            ByVal oFaultEntryData As Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase,
            Optional ByVal bIncludeRawString As Boolean = False)
            Me.New(oFWPlatform, oDiagVersion, iFaultEntryNum, iFaultNumber, iFaultEntryLength, btar, oFaultEntryData, bIncludeRawString)
            _sDeviceIdentifier = sDeviceIdentifier
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="oFWPlatform">value of the firmware platform type of the device</param>
        ''' <param name="oDiagVersion">value of the fault entry diag version of the device</param>
        ''' <param name="iFaultEntryNum">value of the fault entry number of the diag data</param>
        ''' <param name="iFaultNumber">value of the fault number of the fault entry</param>
        ''' <param name="iLength">value of the fault entry length of the diag data</param>
        ''' <param name="btar">byte Array of the raw data of the fault entry data</param>
        ''' <param name="oFaultEntryData">instance of the Fault Entry Data class to access the readout Offsets.</param>
        ''' <param name="bIncludeRawString">Include the Formatted String of the Raw Data (except System Time) for debugging purpose?</param>
        Public Sub New(
            ByVal oFWPlatform As Communication.enFirmwareFamily,
            ByVal oDiagVersion As Version,
            ByVal iFaultEntryNum As Integer,
            ByVal iFaultNumber As Integer,
            ByVal iLength As Integer,
            ByVal btar As Byte(),
            ByVal oFaultEntryData As Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase,
            Optional ByVal bIncludeRawString As Boolean = False)
            Me.LoggedFaultsSinceClear = 0
            ' A diag version of 0.0.0 replaces whatever platform was passed with enum value 1
            ' before it is stored, so the caller's oFWPlatform is ignored in that case.
            ' oDiagVersion must not be Nothing, because CompareTo is called on it.
            If oDiagVersion.CompareTo(New System.Version(0, 0, 0)) = 0 Then
                oFWPlatform = CType(1, Communication.enFirmwareFamily)
            End If
            Me._oFWPlatform = oFWPlatform
            Me._oDiagVersion = oDiagVersion
            Me._iFaultEntryNum = iFaultEntryNum
            Me._iFaultNumber = iFaultNumber
            Me._iFaultEntryLength = iLength
            Me._btar = btar
            ' IncludeDebugInfo must be set before createDataElements, because the sub-elements
            ' copy it in their initialisers.
            Me.IncludeDebugInfo = bIncludeRawString

            ' When Nothing is passed, _oFaultEntryData stays Nothing. createDataElements then
            ' builds a raw-byte-only element, and parsing the system time fails silently.
            If Not oFaultEntryData Is Nothing Then
                _oFaultEntryData = oFaultEntryData
            End If

            createDataElements()
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Create the data elements based on the _oFaultEntryData.
        ''' </summary>
        Private Sub createDataElements()
            ' Builds the display elements, and where the pattern data asks for them the CSV
            ' elements, from _btar. It needs every field to be set first, which is why the
            ' constructor calls it last.
            If Not _oFaultEntryData Is Nothing Then
                Dim sFormatPattern As String = ""
                Dim Length As Integer = 0
                Dim PatternId As Integer = -1

                ' Diag version 0.0.0 means a header-only readout: there is one base element and no
                ' detail or CSV elements.
                If _oDiagVersion.CompareTo(New System.Version(0, 0, 0)) = 0 Then
                    ' old diag readout (only Fault Entry Header Data)
                    Length = _oFaultEntryData.getDataElementLength(clsFaultEntryAbstractBase.enFaultEntryElementType.NonDiagElement, _oDiagVersion, _iFaultEntryLength)
                    ' Inside the constructor _sFaultEntryDisplayed is still "" at this point;
                    ' getDisplayText sets it only after the pattern lookup.
                    sFormatPattern = _oFaultEntryData.getDataElementPattern(clsFaultEntryAbstractBase.enFaultEntryElementType.NonDiagElement,
                                                                             _oDiagVersion,
                                                                             _iFaultNumber,
                                                                             _iFaultEntryLength,
                                                                             False,
                                                                             _sFaultEntryDisplayed,
                                                                             PatternId,
                                                                             Nothing)

                    _sFaultEntryDisplayed = _oFaultEntryData.getDisplayText(_oDiagVersion, _iFaultNumber)

                    ' assign the pattern to the data element
                    oBaseElement = New clsFaultEntryDataElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, _oDiagVersion, Length, _sFaultEntryDisplayed, True, Nothing, Nothing, sFormatPattern, "", "", True) With {.IncludeDebugInfo = Me.IncludeDebugInfo}

                    ' _btar must hold at least Length bytes; this copy is not guarded. A length of
                    ' 0 hands over the whole buffer.
                    If Length > 0 Then
                        Dim btarBase(Length - 1) As Byte
                        Array.Copy(_btar, 0, btarBase, 0, Length)
                        oBaseElement.RawData = btarBase
                    Else
                        oBaseElement.RawData = _btar
                    End If

                    ' new diag readout have base and detail data (ReadOutList DIAG6 base and DIAG6 detail)
                    oDetailElement = Nothing
                Else
                    ' new diag readout have base and detail data (ReadOutList ParallelTransaction1 base and ParallelTransaction1 detail)
                    Dim bHasDetailData As Boolean = False

                    ' get the header length of the faulteentry
                    Length = _oFaultEntryData.getDataElementLength(clsFaultEntryAbstractBase.enFaultEntryElementType.DiagBaseElement, _oDiagVersion, _iFaultEntryLength)
                    sFormatPattern = _oFaultEntryData.getDataElementPattern(clsFaultEntryAbstractBase.enFaultEntryElementType.DiagBaseElement,
                                                                             _oDiagVersion,
                                                                             _iFaultNumber,
                                                                             _iFaultEntryLength,
                                                                             bHasDetailData,
                                                                             _sFaultEntryDisplayed,
                                                                             PatternId,
                                                                             Nothing)

                    _sFaultEntryDisplayed = _oFaultEntryData.getDisplayText(_oDiagVersion, _iFaultNumber)

                    ' assign the pattern to the data element
                    oBaseElement = New clsFaultEntryDataElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, _oDiagVersion, Length, _sFaultEntryDisplayed, True, Nothing, Nothing, sFormatPattern, "", "", True) With {.IncludeDebugInfo = Me.IncludeDebugInfo}

                    ' Fault Base CSV
                    Dim bCSVHasInnerRepeatedData As Boolean = False
                    Dim bCSVHasDetailData As Boolean = False
                    ' get the data for the fault base readout
                    Dim btarBase As Byte()
                    ' The CSV pattern lookup may change the two CSV flags, which then decide
                    ' whether CSV elements are created.
                    Dim dataTemp = _oFaultEntryData.getCSVDataElementPattern(clsFaultEntryAbstractBase.enFaultEntryElementType.DiagBaseElement, _oDiagVersion, _iFaultEntryNum, bCSVHasInnerRepeatedData, bCSVHasDetailData)

                    ' The base element gets only the first Length bytes, and the detail copy below
                    ' uses the size of that array as its start offset.
                    If Length > 0 Then
                        ReDim btarBase(Length - 1)
                        Array.Copy(_btar, 0, btarBase, 0, Length)

                        ' Raw bytes are printed, prefixed by the format pattern, only when
                        ' bHasDetailData is still False after the pattern lookup.
                        If Not bHasDetailData Then
                            ' Include Raw Data
                            oBaseElement.PrintRawData = True
                            oBaseElement.RawDataPrefix = oBaseElement.FormatPattern
                        End If
                    Else
                        btarBase = _btar
                    End If
                    oBaseElement.RawData = btarBase

                    ' A base CSV element exists only when the pattern reports both inner repeated
                    ' data and detail data. Otherwise the CSV properties fall back to the detail
                    ' element or to empty text.
                    If bCSVHasInnerRepeatedData AndAlso bCSVHasDetailData Then
                        oBaseElementCSV = New clsFaultEntryCSVExportElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, _oDiagVersion, Length, _sFaultEntryDisplayed, True, PatternId, dataTemp, _oFaultEntryData.FaultElementHeader, _oFaultEntryData.FaultElementUnit, True)
                        oBaseElementCSV.RawData = btarBase
                    Else
                        oBaseElementCSV = Nothing
                    End If

                    ' Fault Detail CSV
                    ' get the error detail length
                    Length = _oFaultEntryData.getDataElementLength(clsFaultEntryAbstractBase.enFaultEntryElementType.DiagDetailElement, _oDiagVersion, _iFaultEntryLength)

                    Dim oReplaceDelegateForDetails As Func(Of Byte(), String) = Nothing
                    sFormatPattern = _oFaultEntryData.getDataElementPattern(clsFaultEntryAbstractBase.enFaultEntryElementType.DiagDetailElement, _oDiagVersion, _iFaultNumber, _iFaultEntryLength, bHasDetailData, _sFaultEntryDisplayed, PatternId, oReplaceDelegateForDetails)

                    oDetailElement = New clsFaultEntryDataElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, _oDiagVersion, Length, _sFaultEntryDisplayed, True, Nothing, oReplaceDelegateForDetails, sFormatPattern, "", "", True) With {.IncludeDebugInfo = Me.IncludeDebugInfo}

                    ' get the data for the fault detail readout
                    Dim dataTemp2 = _oFaultEntryData.getCSVDataElementPattern(clsFaultEntryAbstractBase.enFaultEntryElementType.DiagDetailElement, _oDiagVersion, _iFaultNumber, bCSVHasInnerRepeatedData, bCSVHasDetailData)

                    Dim btarDetail As Byte()
                    If Length > 0 Then
                        ' there are details included
                        ReDim btarDetail(Length - 1)
                        Try
                            ' Detail bytes start right after the base bytes, at the length of the
                            ' base element's raw data. For example, with 20 base bytes and 12
                            ' detail bytes the buffer needs at least 32 bytes, and bytes 20 to 31
                            ' go to the detail element. A buffer that is too short makes the copy
                            ' throw, and the detail then falls back to an empty array, so the
                            ' constructor does not fail.
                            Array.Copy(_btar, oBaseElement.RawData.Length, btarDetail, 0, Length)
                        Catch ex As Exception
                            ' ReDim to -1 gives a zero-length array, not Nothing.
                            ReDim btarDetail(-1)
                        End Try

                        If Not bHasDetailData Then
                            ' Include Raw Data
                            oDetailElement.PrintRawData = True
                            oDetailElement.RawDataPrefix = oDetailElement.FormatPattern
                        End If
                        oDetailElement.RawData = btarDetail
                    Else
                        ' With no detail length, the detail element still exists but shows an
                        ' empty value.
                        oDetailElement.RawData = New Byte() {}
                        btarDetail = New Byte() {}
                    End If
                    oDetailElement.RawData = btarDetail

                    ' The flags as they stand after the detail CSV lookup decide this; a Nothing
                    ' element just yields empty CSV columns.
                    If bCSVHasInnerRepeatedData Then
                        If bCSVHasDetailData Then
                            oDetailElementCSV = New clsFaultEntryCSVExportElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, _oDiagVersion, Length, _sFaultEntryDisplayed, True, PatternId, dataTemp2, _oFaultEntryData.FaultElementHeader, _oFaultEntryData.FaultElementUnit, False)
                            oDetailElementCSV.RawData = btarDetail
                        Else
                            oDetailElementCSV = Nothing
                        End If
                    Else
                        oDetailElementCSV = Nothing ' -> skip detail element
                    End If
                End If
            Else
                ' dummy fault entry data class used for displaying entry data as raw bytes - (inner parsing command for receiving fault entry data)
                oBaseElement = New clsFaultEntryDataElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, New System.Version(0, 0, 0), 0, "", True, Nothing, Nothing, "", "", "", True)
                ' The dummy has no pattern and version 0.0.0, so it can only show raw bytes.
                oBaseElement.PrintRawData = True
                oBaseElement.RawData = _btar
                oDetailElement = Nothing
            End If
        End Sub

#End Region

#Region " IFaultElement Implementation "

        ''' <summary>
        ''' Returns the snapshot number of the detail CSV element. If no detail CSV element is available returns -1.
        ''' </summary>
        Public ReadOnly Property SnapshotNumber As Integer Implements ICSVExport.SnapshotNumber
            Get
                ' -1 marks an entry without detail CSV data and is written as-is into a
                ' SNAPSHOT_NUM column.
                If Not oDetailElementCSV Is Nothing Then
                    Return oDetailElementCSV.SnapshotNumber
                Else
                    Return -1
                End If
            End Get
        End Property

        ''' <summary>Returns the FaultEntryNum configured.</summary>
        ''' <returns>value of the FaultEntryNum configured.</returns>
        Public ReadOnly Property FaultEntryNum() As Integer Implements IFaultElement.FaultEntryNum
            Get
                Return _iFaultEntryNum
            End Get
        End Property

        ''' <summary>Returns the DeviceIdentifier configured.</summary>
        ''' <returns>value of the DeviceIdentifier configured.</returns>
        Public ReadOnly Property DeviceIdentifier() As String
            Get
                Return _sDeviceIdentifier
            End Get
        End Property

        ''' <summary>Gets the FaultNumber configured.</summary>
        ''' <value>value of the FaultNumber configured.</value>
        ''' <returns>value of the FaultNumber configured.</returns>
        Public ReadOnly Property FaultNumber() As System.Enum Implements IFaultElement.FaultNumber
            Get
                ' Casting to an enum does not check the value, so an unknown fault number still
                ' converts, and ToString then gives the number itself.
                Return CType(_iFaultNumber, Global.GarroVik.Communication.UART.DataTypes.Fault.EFaultNumber)
            End Get
        End Property

        ''' <summary>Gets the FaultNumber configured.</summary>
        ''' <value>value of the FaultNumber configured.</value>
        ''' <returns>value of the FaultNumber configured.</returns>
        Public ReadOnly Property FaultNum() As Integer Implements IFaultElement.FaultNum
            Get
                Return _iFaultNumber
            End Get
        End Property

        ''' <summary>Returns the VisibleFault configured.</summary>
        ''' <returns>value of the VisibleFault configured.</returns>
        Public ReadOnly Property VisibleFault() As String Implements IFaultElement.VisibleFault
            Get
                Return _sFaultEntryDisplayed
            End Get
        End Property

        ''' <summary>
        ''' Returns the Length of the data element.
        ''' </summary>
        ''' <returns>The Length of the data element.</returns>
        Public Overrides Property Length As Integer
            Get
                ' This is the length of the whole fault entry, not of the base or detail part.
                Return _iFaultEntryLength
            End Get
            Set(ByVal value As Integer)
                _iFaultEntryLength = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the number of logged faults counter since the last faults were cleared.
        ''' </summary>
        ''' <value>number of logged faults counter since the last faults were cleared.</value>
        ''' <returns>number of logged faults counter since the last faults were cleared.</returns>
        Public Property LoggedFaultsSinceClear() As Integer Implements IFaultElement.LoggedFaultsSinceClear
            Get
                Return _LoggedFaultsSinceClear
            End Get
            Set(ByVal value As Integer)
                _LoggedFaultsSinceClear = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the system time counter to parse the fault entry system time as offset.<br/>
        ''' (the property will start the parse system time process)
        ''' </summary>
        ''' <value>system time of the fault entries stored in the diag data of the device.</value>
        ''' <returns>system time fault entries of the fault entry system time.</returns>
        Public Property OperationTime() As UInt32 Implements IFaultElement.OperationTime
            Get
                Return _uiOperationTime
            End Get
            Set(ByVal value As UInt32)
                ' Setting this triggers a new parse of the sort field, so setting it after RawData
                ' yields the HiAl_2 offset sort.
                _uiOperationTime = value
                ' call the parse of the system time
                parseSystemTime()
            End Set
        End Property

        ''' <summary>
        ''' Gets the compare pattern for the data element.
        ''' </summary>
        ''' <returns>the compare pattern for the data element.</returns>
        Public Overrides ReadOnly Property Name() As String
            Get
                'Prepare the name text for diag data elements
                If Not Me.oBaseElement Is Nothing Then
                    ' The overall number counts back from the logged-faults counter. For example,
                    ' 10 logged faults and entry 3 give 10 - 3 - 1 = 6. It is 0 while the counter
                    ' is unset, and negative when FaultEntryNum is at or above the counter; the
                    ' "Overall Fault Nr." and "Stored " text is then left out.
                    Dim iFaultNumber As Integer = IIf(LoggedFaultsSinceClear > 0, LoggedFaultsSinceClear - FaultEntryNum - 1, 0)

                    ' IIf always evaluates both branches, so every branch here has to be safe to
                    ' build even when its condition is false.
                    Return CStr(IIf(Me.VisibleFault <> "", "Displayed Fault: " & Me.VisibleFault & vbCrLf, "")) _
                           & CStr(IIf(iFaultNumber >= 0, "Overall Fault Nr.: " & iFaultNumber.ToString & vbCrLf & "Stored ", "")) _
                           & Me.oBaseElement.Name _
                           & CStr(IIf(Me.DeviceIdentifier <> "", vbCrLf & "[Device: " & Me.DeviceIdentifier & "]", ""))
                Else
                    Return ""
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the value of the data element as formatted string.
        ''' </summary>
        ''' <returns>the value of the data element as formatted string.</returns>
        Public Overrides ReadOnly Property FormattedValue() As String
            Get
                Dim ValueToShow As String = ""

                If Not FaultBaseElement Is Nothing Then
                    ValueToShow += FaultBaseElement.FormattedValue

                    ' Elapsed time is shown only on HiAl_2, and only when both the operation time
                    ' and the entry's system time are nonzero.
                    If FWPlatform = enFirmwareFamily.ControlBox_HiAl_2 Then
                        Dim readingSystemTime As UInt32 = _oFaultEntryData.getSystemTime(_oDiagVersion, RawData)
                        If OperationTime <> 0 AndAlso readingSystemTime <> 0 Then
                            ValueToShow &= vbCrLf & "Elapsed time= " & _oFaultEntryData.getSystemTimeOffsetString(_oDiagVersion, RawData, OperationTime, False, True)
                        End If
                    End If
                End If

                If Not FaultDetailElement Is Nothing Then
                    ' Base and detail text are separated by a "---" line.
                    ValueToShow += vbCrLf & "---" & vbCrLf & FaultDetailElement.FormattedValue
                End If

                Return ValueToShow
            End Get
        End Property

        ''' <summary>Returns the FWPlatform type of the device.</summary>
        ''' <returns>value of the FWPlatform type of the device.</returns>
        Public ReadOnly Property FWPlatform() As Communication.enFirmwareFamily Implements IFaultElement.FWPlatform
            Get
                Return Me._oFWPlatform
            End Get
        End Property

        ''' <summary>Returns or sets the DiagVersion type of the configured device.</summary>
        ''' <value>DiagVersion type of the configured device.</value>
        ''' <returns>DiagVersion type of the configured device.</returns>
        Public Property DiagVersion() As Version Implements IFaultElement.DiagVersion
            Get
                Return Me._oDiagVersion
            End Get
            Set(ByVal objValue As Version)
                _oDiagVersion = objValue
            End Set
        End Property

        ''' <summary>Gets or Sets the FaultBaseElement of the configured diag fault data object.</summary>
        ''' <value>IDataElement of the FaultBaseElement of the configured diag fault data object.</value>
        ''' <returns>IDataElement of the FaultBaseElement of the configured diag fault data object.</returns>
        Public Property FaultBaseElement() As IDataElement
            Get
                Return Me.oBaseElement
            End Get
            Set(ByVal value As IDataElement)
                Me.oBaseElement = value
            End Set
        End Property

        ''' <summary>Gets or sets the FaultDetailElement value.</summary>
        ''' <value>FaultDetailElement value of the configured diag fault data object.</value>
        ''' <returns>FaultDetailElement value of the configured diag fault data object.</returns>
        Public Property FaultDetailElement() As IDataElement
            Get
                Return Me.oDetailElement
            End Get
            Set(ByVal value As IDataElement)
                Me.oDetailElement = value
            End Set
        End Property

#End Region

#Region " Properties "

        ''' <summary>
        ''' Overloaded. Returns or sets the raw data of the data element.
        ''' </summary>
        ''' <returns>the raw data of the data element.</returns>
        Public Overloads Overrides Property RawData() As Byte()
            Get
                Return MyBase.RawData
            End Get
            Set(ByVal value As Byte())
                ' Every raw data change rebuilds SortingField.
                MyBase.RawData = value
                parseSystemTime()
            End Set
        End Property

#End Region

#Region " ICSVExportDataElement implementation "

        ''' <summary>
        ''' Taken from the base CSV element if there is one, otherwise from the detail element,
        ''' otherwise "".
        ''' </summary>
        Public Overridable ReadOnly Property CSVDataHeader As String Implements ICSVExport.CSVDataHeader
            Get
                Dim sCSVHeaders As String = ""

                If Not Me.oBaseElementCSV Is Nothing Then
                    sCSVHeaders = Me.oBaseElementCSV.CSVDataHeader
                ElseIf Not oDetailElementCSV Is Nothing Then
                    sCSVHeaders = oDetailElementCSV.CSVDataHeader
                End If

                Return sCSVHeaders
            End Get
        End Property

        Public ReadOnly Property CSVDataUnit As String Implements ICSVExport.CSVDataUnit
            Get
                Dim sCSVUnits As String = ""

                If Not Me.oBaseElementCSV Is Nothing Then
                    sCSVUnits = Me.oBaseElementCSV.CSVDataUnit
                ElseIf Not oDetailElementCSV Is Nothing Then
                    sCSVUnits = oDetailElementCSV.CSVDataUnit
                End If
                Return sCSVUnits
            End Get
        End Property

        Public Overridable ReadOnly Property CSVDataValues As String Implements ICSVExport.CSVDataValues
            Get
                Dim listCSVValues As New List(Of String)

                ' Values follow the order of FaultElementHeader one for one, with "" for anything
                ' unknown, so columns stay aligned with the header row. With no header list the
                ' result is "".
                If _oFaultEntryData?.FaultElementHeader IsNot Nothing Then
                    _oFaultEntryData?.FaultElementHeader.ForEach(Sub(o)
                                                                     ' Header names are matched without regard to case.
                                                                     Select Case o.ToString.ToUpper
                                                                         Case "FAULT_NUM"
                                                                             listCSVValues.Add(FaultEntryNum.ToString)
                                                                         Case "FAULT_TYPE"
                                                                             ' The fault type comes from the base element only
                                                                             ' when that element implements IFaultElement.
                                                                             If oBaseElement IsNot Nothing AndAlso TypeOf oBaseElement Is IFaultElement Then
                                                                                 listCSVValues.Add(DirectCast(oBaseElement, IFaultElement).FaultNumber.ToString)
                                                                             Else
                                                                                 listCSVValues.Add("")
                                                                             End If
                                                                         Case "FAULT_TYPE_NUM"
                                                                             If oBaseElement IsNot Nothing AndAlso TypeOf oBaseElement Is IFaultElement Then
                                                                                 listCSVValues.Add(DirectCast(oBaseElement, IFaultElement).FaultNum.ToString)
                                                                             Else
                                                                                 listCSVValues.Add("")
                                                                             End If
                                                                         Case "SNAPSHOT_NUM"
                                                                             listCSVValues.Add(SnapshotNumber.ToString)
                                                                         Case "DEVICE_IDENTIFIER"
                                                                             listCSVValues.Add(DeviceIdentifier)
                                                                         Case Else
                                                                             ' A null chain here yields Nothing, which If treats
                                                                             ' as False. Base CSV values win over detail values
                                                                             ' for the same key.
                                                                             If oBaseElementCSV?.CSVDataElements?.ContainsKey(o) Then
                                                                                 listCSVValues.Add(oBaseElementCSV.CSVDataElements(o))
                                                                             Else
                                                                                 If oDetailElementCSV?.CSVDataElements?.ContainsKey(o) Then
                                                                                     listCSVValues.Add(oDetailElementCSV.CSVDataElements(o))
                                                                                 Else
                                                                                     listCSVValues.Add("")
                                                                                 End If
                                                                             End If
                                                                     End Select
                                                                 End Sub)
                End If

                ' The separator is always ";", whatever the current culture's list separator is.
                Return String.Join(";", listCSVValues.Select(Function(s) s.ToString).ToArray)
            End Get
        End Property

        ''' <summary>
        ''' Merges the base and detail values; when a key appears in both, the base value is kept.
        ''' </summary>
        Protected Overridable ReadOnly Property CSVDataElements() As Dictionary(Of System.Enum, String)
            Get
                Dim listCSVDataElements As New Dictionary(Of System.Enum, String)

                If Not oBaseElementCSV Is Nothing Then
                    For Each entryCSV As KeyValuePair(Of System.Enum, String) In oBaseElementCSV.CSVDataElements
                        If Not listCSVDataElements.ContainsKey(entryCSV.Key) Then
                            listCSVDataElements.Add(entryCSV.Key, entryCSV.Value)
                        End If
                    Next
                End If
                If Not oDetailElementCSV Is Nothing Then
                    For Each entryCSV As KeyValuePair(Of System.Enum, String) In oDetailElementCSV.CSVDataElements
                        If Not listCSVDataElements.ContainsKey(entryCSV.Key) Then
                            listCSVDataElements.Add(entryCSV.Key, entryCSV.Value)
                        End If
                    Next
                End If

                Return listCSVDataElements
            End Get
        End Property

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Recomputes SortingField from the current raw data and OperationTime. The setters of both
        ''' properties call it, so it runs again whenever either one changes. Debug output is
        ''' switched off during parsing so that the sort key holds only the time text.
        ''' </summary>
        Private Sub parseSystemTime()
            ' Every exception is swallowed, including the one thrown when no fault entry data is
            ' set. This way the RawData and OperationTime setters never throw from here, and
            ' SortingField keeps its previous value.
            Try
                Dim bIncludeRawString As Boolean = Me.IncludeDebugInfo

                ' suppress any output from parseData()
                Me.IncludeDebugInfo = False

                Select Case Me.FWPlatform
                        ' ControlBox_HiAl_2 itl. CU-LD base the system time on the operation time at the fault event vs. current operation time
                    Case enFirmwareFamily.ControlBox_HiAl_2
                        ' On HiAl_2 the entry is sorted by its offset from the current operation
                        ' time. If either time is 0, it falls back to the plain system time
                        ' pattern, like the other platforms.
                        Dim readingSystemTime As UInt32 = Me._oFaultEntryData.getSystemTime(_oDiagVersion, RawData)
                        If OperationTime <> 0 AndAlso readingSystemTime <> 0 Then
                            Me.SortingField = Me._oFaultEntryData.getSystemTimeOffsetString(_oDiagVersion, readingSystemTime, OperationTime, False, False)
                        Else
                            Me.SortingField = parseData(MyBase.RawData, _oFaultEntryData.getSystemTimePattern(_oDiagVersion), "", "", "", False, False, False, Nothing, Nothing)
                        End If
                    Case Else
                        ' Set the SortingField to the System Time of the FaultEntry.
                        Me.SortingField = parseData(MyBase.RawData, _oFaultEntryData.getSystemTimePattern(_oDiagVersion), "", "", "", False, False, False, Nothing, Nothing)
                End Select

                Me.IncludeDebugInfo = bIncludeRawString
            Catch ex As Exception

            End Try
        End Sub

#End Region

    End Class

#End Region

#Region " ControlboxIDDataElement abstract class "

    ''' <summary>
    ''' Data Element container class for the control box id data.<br/>
    ''' </summary>
    ''' <remarks>
    ''' The clsCBIDDataAbstract class is an abstract class, cause a generic class is not possible
    ''' because of the different Enumerations of Controlbox ID Data used by the different interfaces.<br/>
    ''' </remarks>
    Public MustInherit Class clsCBIDDataAbstract

        ''' <summary>Contains the entries for the Controlbox ID Data Elements.</summary>
        Protected dicControlboxIDDataElement As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.ECBIDData, clsCBIDDataElement)

#Region " Definitions "

        Public Const C_IU_CHARACTERISTIC_SIZE As Integer = 16
        Public Const C_INTERNAL_PRODUCT_INFO_SIZE As Integer = 8

        ''' <summary>
        ''' The calibration block is the sum of its parts: 20 + 5 + 10 + 2 + 2 + 17 = 56. Changing
        ''' one part length means changing the padding or the total as well.
        ''' </summary>
        Public Const C_HW_CALIB_DATA_SIZE As Integer = 56
        Public Const C_HW_CALIBDATA_SHUNTVALUES_LENGTH As Integer = 20
        Public Const C_HW_CALIBDATA_SMPSVALUES_LENGTH As Integer = 5
        Public Const C_HW_CALIBDATA_OVERTEMPVALUES_LENGTH As Integer = 10
        Public Const C_HW_CALIBDATA_ES2PULLUPRESVALUES_LENGTH As Integer = 2
        Public Const C_HW_CALIBDATA_FLYBACKVALUES_LENGTH As Integer = 2
        Public Const C_HW_CALIBDATA_PADDINGBYTES_LENGTH As Integer = 17

        Public Const C_INTERNAL_PRODUCT_TYPE_SIZE As Integer = 2
        Public Const C_SHORT_VERSION_SIZE As Integer = 2
        Public Const C_LONG_VERSION_SIZE As Integer = 4
        Public Const C_EXTRALONG_VERSION_SIZE As Integer = 6
        Public Const C_DISPLAYED_PRODUCT_NAME_SIZE As Integer = 30
        Public Const C_BRANDING_SIZE As Integer = 2
        Public Const C_PARAMETERIZATIONINFO_USERPC_SIZE As Integer = 36
        Public Const C_PARAMETERIZATIONINFO_DATETIME_SIZE As Integer = 16

#End Region

#Region " Constructors + Destructor "

        Protected Sub New()
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns the internally stored data elements as hashtable.
        ''' </summary>
        ''' <returns>internally stored data elements as hashtable.</returns>
        Public Function getControlboxIDDataElementHT() As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.ECBIDData, clsCBIDDataElement)
            ' Never returns Nothing. The empty dictionary is new on each call and is not stored,
            ' so adding to it has no effect on this object.
            If Not dicControlboxIDDataElement Is Nothing Then
                Return dicControlboxIDDataElement
            Else
                Return New Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.ECBIDData, clsCBIDDataElement)
            End If
        End Function

        ''' <summary>
        ''' Returns a control box id data element based on the ID.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <returns>the CBID Data Element object.</returns>
        Public Function getControlboxIDDataElement(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData) As clsCBIDDataElement

            ' Returns a clone so callers can set RawData without changing the registered template.
            ' The clone is shallow, so the arrays and delegates are shared until they are
            ' replaced.
            If dicControlboxIDDataElement.ContainsKey(oCBID) Then
                Return CType(dicControlboxIDDataElement(oCBID).Clone, clsCBIDDataElement)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the address for the requested dataelement.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <returns>the address of the CBID Data Element.</returns>
        Public Function getAddress(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData) As Integer
            ' The address is the enum value itself, so enCBIDData values must equal the device
            ' offsets.
            Return CInt(oCBID)
        End Function

        ''' <summary>
        ''' Returns the length of the requested dataelement.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <param name="oDeviceType">the Device Type (Used to workaround the new changed cu byte count of 32 in case of cu a5200)</param>
        ''' <returns>the length of the CBID Data Element.</returns>
        Public Function getLength(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData, ByVal oDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice, Optional ByRef bDynamicLength As Boolean = False) As Integer
            Dim Length As Integer = 0
            Dim DynamicLengthFieldAttributeArray As Object()

            ' GetField returns Nothing for a value that is not a named member of ECBIDData, so
            ' oCBID must be a defined member. bDynamicLength is set through ByRef before any
            ' return, so callers can always read it.
            DynamicLengthFieldAttributeArray = GetType(Global.GarroVik.Communication.Base.DataTypes.ECBIDData).GetField(oCBID.ToString).GetCustomAttributes(GetType(Global.GarroVik.Communication.Base.DataTypes.DynamicLengthFieldsAttribute), False)
            Length = DynamicLengthFieldAttributeArray.Length
            bDynamicLength = (Length > 0)

            If bDynamicLength Then
                Return CType(DynamicLengthFieldAttributeArray(0), Global.GarroVik.Communication.Base.DataTypes.DynamicLengthFieldsAttribute).MinLength
            ElseIf ((oDeviceType = Global.GarroVik.Communication.Base.DataTypes.EDevice.lngTCControlBoxA5200_35_LP) Or _
                    (oDeviceType = Global.GarroVik.Communication.Base.DataTypes.EDevice.lngTCControlBoxA5200_35_BD) Or _
                    (oDeviceType = Global.GarroVik.Communication.Base.DataTypes.EDevice.lngTCControlBoxA5200_39_BD)) _
                   AndAlso (oCBID = Global.GarroVik.Communication.Base.DataTypes.ECBIDData.HWIdentNr) Then
                Return 32
            Else
                ' Throws KeyNotFoundException when the derived class has not registered oCBID.
                Return dicControlboxIDDataElement(oCBID).Length
            End If
        End Function

        ''' <summary>
        ''' Returns the result length of the requested dataelement.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <param name="oDeviceType">the Device Type (Used to workaround the new changed cu byte count of 32 in case of cu a5200)</param>
        ''' <returns>the result length of the CBID Data Element.</returns>
        Public Function getResultCodeLengthOfControlboxID(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData, ByVal oDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice) As Integer
            Return getLength(oCBID, oDeviceType)
        End Function

        ''' <summary>
        ''' Returns the raw byte array of the requested dataelement.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <param name="oDeviceType">the Device Type (Used to workaround the new changed cu byte count of 32 in case of cu a5200)</param>
        ''' <returns>the raw byte array of the CBID Data Element.</returns>
        Public Function createByteArrayForControlboxID(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData, ByVal oDeviceType As Global.GarroVik.Communication.Base.DataTypes.EDevice) As Byte()
            ' The array size follows getLength, including the fixed 32-byte HWIdentNr case.
            Return New Byte(Me.getLength(oCBID, oDeviceType) - 1) {}
        End Function

        ''' <summary>
        ''' Returns whether the requested dataelement is ReadOnly.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <returns>True if the requested dataelement is ReadOnly.</returns>
        Public Function getIsReadOnly(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData) As Boolean
            ' Throws KeyNotFoundException for an element that is not registered.
            Return dicControlboxIDDataElement(oCBID).IsReadOnly
        End Function

        ''' <summary>
        ''' Returns the replace delegate.
        ''' </summary>
        ''' <param name="oCBID">ID enumeration of the requested data element.</param>
        ''' <returns>the replace delegate.</returns>
        Public Function getValueReplaceDelegate(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData) As Func(Of Long, String)
            Return dicControlboxIDDataElement(oCBID).ValueReplaceDelegate
        End Function

        ''' <summary>
        ''' Returns parsed result data for CBID Data Elements.<br/>
        ''' </summary>
        ''' <param name="dicControlboxID">Hashtable containing the return data from controlbox result code for CBID Data.</param>
        ''' <param name="oControlBoxIDData">CBIDData class to get Elements from.</param>
        ''' <param name="bIgnoreSecurity">Flag to ignore security.</param>
        ''' <param name="bIsLDMemberLoggedOn">Flag to parse the CBID elements for LD user.</param>
        ''' <returns>List of IDataElements.</returns>
        Public Shared Function parseCBIDData(ByVal dicControlboxID As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.ECBIDData, Byte()), ByVal oControlBoxIDData As clsCBIDDataAbstract, ByVal bIgnoreSecurity As Boolean, ByVal bIsLDMemberLoggedOn As Boolean) As List(Of IDataElement)
            Dim oIDataElementList As New List(Of IDataElement)
            Dim oCBIDDataElement As clsCBIDDataElement

            ' Enum.GetValues returns values sorted by value, so the result list is ordered by
            ' address.
            For Each eCBIDDataEnum As Global.GarroVik.Communication.Base.DataTypes.ECBIDData In System.Enum.GetValues(GetType(Global.GarroVik.Communication.Base.DataTypes.ECBIDData))
                oCBIDDataElement = oControlBoxIDData.getControlboxIDDataElement(eCBIDDataEnum)
                ' An element is included when security is ignored, when an LD member is logged on,
                ' or when it is marked visible to customers. In every case the readout must
                ' contain its key.
                If (Not oCBIDDataElement Is Nothing) AndAlso (bIgnoreSecurity Or bIsLDMemberLoggedOn Or ((Not bIsLDMemberLoggedOn) And oCBIDDataElement.IsVisibleByCustomer)) AndAlso dicControlboxID.ContainsKey(eCBIDDataEnum) Then
                    oCBIDDataElement.RawData = dicControlboxID(eCBIDDataEnum)
                    ' A readout entry whose bytes are Nothing is skipped.
                    If Not oCBIDDataElement.RawData Is Nothing Then
                        oIDataElementList.Add(oCBIDDataElement)
                    End If
                End If
            Next

            Return oIDataElementList
        End Function

#End Region

    End Class

#End Region

#Region " ControlboxIDDataElement class "

    ''' <summary>
    ''' Data Element class for the control box id data for validation and display reason<br/>
    ''' </summary>
    Public Class clsCBIDDataElement
        Inherits clsControlboxDataElement
        Implements IIDElement

        Private oCBIDEnum As Global.GarroVik.Communication.Base.DataTypes.ECBIDData
        Private bIsDynamicLength As Boolean = False

        ''' <summary>
        ''' Returns or sets to length of the data element.
        ''' </summary>
        ''' <returns>to length of the data element.</returns>
        Public Overrides Property Length() As Integer
            Get
                ' A dynamic-length field reports the size of its actual data once RawData is set,
                ' and the configured length before that.
                If bIsDynamicLength AndAlso Not Me.RawData Is Nothing Then
                    Return Me.RawData.Length
                Else
                    Return MyBase.Length
                End If

            End Get
            Set(ByVal value As Integer)
                MyBase.Length = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the name/string for this data element.
        ''' </summary>
        ''' <returns>the name/string for this data element.</returns>
        Public Overrides ReadOnly Property Name() As String
            Get
                Return oCBIDEnum.ToString
            End Get
        End Property

#Region " IIDElement Implementation "

        ''' <summary>Returns the CBID configured.</summary>
        ''' <returns>value of the CBID configured.</returns>
        Public ReadOnly Property CBID() As Global.GarroVik.Communication.Base.DataTypes.ECBIDData Implements IIDElement.CBID
            Get
                Return Me.oCBIDEnum
            End Get
        End Property

#End Region

#Region " Constructors + Destructor "

        ''' <summary>
        ''' Constructor<br/>
        ''' </summary>
        ''' <param name="oCBID">value of control box id data offset of the assigned control box id element.</param>
        ''' <param name="iCBIDLength">value of control box id data length of the assigned control box id element.</param>
        ''' <param name="dSingleValueReplacementDelegate">delegate in case that ReplecementDelegate is used.</param>
        ''' <param name="sFormatPattern">string value for the format pattern of the data element, includind default spaces</param>
        ''' <param name="sComparePattern">string value for the format pattern of the data element for comparing purposes (only the values are used), includind default spaces</param>
        ''' <param name="bConvertShowHex">Flag for displaying value as hex or decimal value</param>
        Public Sub New(ByVal oCBID As Global.GarroVik.Communication.Base.DataTypes.ECBIDData _
                       , ByVal iCBIDLength As Integer _
                       , ByVal bSigned As Boolean _
                       , ByVal isReadOnly As Boolean _
                       , ByVal dFullReplacementDelegate As Func(Of Byte(), String) _
                       , ByVal dSingleValueReplacementDelegate As Func(Of Long, String) _
                       , Optional ByVal sFormatPattern As String = "" _
                       , Optional ByVal sComparePattern As String = "" _
                       , Optional ByVal sCompareResultText As String = "" _
                       , Optional ByVal bComparePatternForInnerRepeat As Boolean = False _
                       , Optional ByVal bVisibleByCustomer As Boolean = False _
                       , Optional ByVal bConvertShowHex As Boolean = False)
            Me.oCBIDEnum = oCBID
            Me.iLength = iCBIDLength
            ' The check matches getLength and needs oCBID to be a named enum member.
            bIsDynamicLength = GetType(Global.GarroVik.Communication.Base.DataTypes.ECBIDData).GetField(oCBID.ToString).GetCustomAttributes(GetType(Global.GarroVik.Communication.Base.DataTypes.DynamicLengthFieldsAttribute), False).Length > 0
            Me.bSignedDataValue = bSigned
            Me.bReadOnly = isReadOnly
            Me.dFullReplaceDelegate = dFullReplacementDelegate
            Me.dValueReplaceDelegate = dSingleValueReplacementDelegate
            ' Further down, commas are replaced by the culture's decimal separator before
            ' semicolons are replaced by its list separator. Reversing that order would break
            ' cultures whose list separator is a comma, such as en-US, because the inserted commas
            ' would then turn into dots. sFormatPattern must not be Nothing; the optional texts
            ' default to "".
            Me.bHexOutput = bConvertShowHex
            ' correct the pattern if necessary
            Me.sPattern = sFormatPattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString). _
                                         Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            ' correct the pattern if necessary
            Me._sComparePattern = sComparePattern.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString). _
                                                  Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            ' correct the text if necessary
            Me._sCompareResultText = sCompareResultText.Replace(",", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString). _
                                                  Replace(";", System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator.ToString)
            ' set if the data elements compare pattern values will be replaced by the external compare pattern (where match)
            Me._bVisibleByCustomer = bVisibleByCustomer
            Me._bComparePatternForInnerRepeat = bComparePatternForInnerRepeat
        End Sub

        ''' <summary>
        ''' Creates a new object that is a copy of the current instance.
        ''' </summary>
        ''' <returns>A new object that is a copy of this instance.</returns>
        Public Overrides Function Clone() As Object
            ' This is a shallow copy; the delegates and the current RawData array are shared with
            ' the original.
            Return Me.MemberwiseClone
        End Function

#End Region

    End Class

#End Region

End Namespace
