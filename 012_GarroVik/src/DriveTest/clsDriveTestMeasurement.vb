' Holds one measured drive-test signal: clsDriveTestMeasurementBaseV2 keeps the persisted identity
' and tolerance ranges, and clsDriveTestMeasurement adds a live plotting buffer, per-direction
' statistics and the signal's place in the XCP DAQ layout. Setting DriveTestParameter copies the
' parameter's name, ID and firmware ID into the persisted base fields, so both constructors set it
' last, after the buffers exist. Samples go to the rolling point list for display and through
' addStatistics into timestamp-keyed dictionaries: the all-directions one, plus the UP or DOWN one
' when a direction is given. Range checks are passed on to RangeCollection, which is filled from
' old V1 min/max pairs or shared with another V2 object. toXML writes the fields, then the ranges,
' then the closing tag.
Imports GarroVik.Tools
Imports GarroVik.Communication
Imports ZedGraph

Namespace DriveTest

    Public Class clsDriveTestMeasurement
        Inherits clsDriveTestMeasurementBaseV2
        Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement

        ''' <summary>
        ''' Backing field for DriveTestParameter and, through the interface, IXCPDAQParameter; both
        ''' return this same object.
        ''' </summary>
        Private oDriveTestParameter As ObjectData.clsDriveTestParameter

        ' Dictionary including statistical info for each point in time (including delta values if available) soted by timestamp
        Private sdicStatisticalMeasurementsAll As Utilities.clsStatisticalSortedDictionary
        ' Dictionary including statistical info for each point in time in UP direction sorted by timestamp
        Private sdicStatisticalMeasurementsUp As Utilities.clsStatisticalSortedDictionary
        ' Dictionary including statistical info for each point in time in DOWN direction sorted by timestamp
        Private sdicStatisticalMeasurementsDown As Utilities.clsStatisticalSortedDictionary
        ' Showtime rolling pointlist for all curves
        Private lstParamRollingPairList As RollingPointPairList
        ''' <summary>
        ''' Capacity used whenever intPointPairCapacity is zero or negative, which includes the
        ''' initial -1, so a measurement that never had a capacity set buffers 15000 points.
        ''' </summary>
        Private Const C_ROLLINGPOINTPAIRLIST_SHOWTIME_CAPACITY As Integer = 15000
        'V1.0.121 
        Private intPointPairCapacity As Integer = -1

        ''' <summary>
        ''' XCP DAQ placement values, exposed only through the interface properties below; this
        ''' class stores them and never computes them itself.
        ''' </summary>
        Private iDAQListIndex As Integer = 0
        Private iODTListNumber As Integer = 0
        Private iODTEntryNumber As Integer = 0
        Private iODTEntryByteIndex As Integer = 0

        ''' <summary>
        ''' Only affects CurveType, where it chooses PRIMARY for parameters with a negative actuator
        ''' number.
        ''' </summary>
        Private bPrimaryYAxis As Boolean = False

        ' V1.0.011
        Private bErrorParameter As Boolean = False
        ' V1.0.011
        Private bAutoMoveParameter As Boolean = False


        ''' <summary>
        ''' The dictionaries and the buffer are built before DriveTestParameter is assigned, because
        ''' that setter reads the parameter's fields. A Nothing parameter therefore throws there.
        ''' The buffer size comes from PointPairCapacity, which is 15000 at this point because no
        ''' capacity has been set yet.
        ''' </summary>
        Public Sub New(ByVal oDriveTestParam As ObjectData.clsDriveTestParameter)
            MyBase.New()
            StatisticalMeasurementSDictAll = New Utilities.clsStatisticalSortedDictionary()
            StatisticalMeasurementSDictUp = New Utilities.clsStatisticalSortedDictionary()
            StatisticalMeasurementSDictDown = New Utilities.clsStatisticalSortedDictionary()
            lstParamRollingPairList = New RollingPointPairList(PointPairCapacity)
            DriveTestParameter = oDriveTestParam
        End Sub

        ''' <summary>
        ''' Stores the given list itself instead of creating one, so several measurements can feed
        ''' one buffer, and PointPairCapacity is neither applied nor checked against the list's real
        ''' size.
        ''' </summary>
        Public Sub New(ByVal oDriveTestParam As ObjectData.clsDriveTestParameter, ByVal lstPointPairList As RollingPointPairList)
            MyBase.New()
            StatisticalMeasurementSDictAll = New Utilities.clsStatisticalSortedDictionary()
            StatisticalMeasurementSDictUp = New Utilities.clsStatisticalSortedDictionary()
            StatisticalMeasurementSDictDown = New Utilities.clsStatisticalSortedDictionary()
            lstParamRollingPairList = lstPointPairList
            DriveTestParameter = oDriveTestParam
        End Sub

        ' ---------------------
        ' RollingPointPairList
        ' ---------------------

        Public Property RollingPointPairList() As RollingPointPairList
            Get
                Return lstParamRollingPairList
            End Get
            Set(ByVal value As RollingPointPairList)
                lstParamRollingPairList = value
            End Set
        End Property

        Public Property PointPairCapacity() As Integer
            Get
                ' A stored value of 0 or -1 yields 15000, while 500 yields 500. Reading the
                ' property never returns zero or a negative number, so the RollingPointPairList
                ' constructors always get a usable size.
                Return CInt(IIf(intPointPairCapacity <= 0, C_ROLLINGPOINTPAIRLIST_SHOWTIME_CAPACITY, intPointPairCapacity))
            End Get
            Set(ByVal value As Integer)
                intPointPairCapacity = value
            End Set
        End Property

        ''' <summary>
        ''' Records the capacity and then builds a fresh, empty list from it, so calling this with 0
        ''' results in a 15000-point buffer. Anyone still holding the previous list keeps the old
        ''' instance and its points.
        ''' </summary>
        Public Sub reinitPointPairList(ByVal intCapacity As Integer)
            PointPairCapacity = intCapacity
            ' Initializes RollingPointPairList
            lstParamRollingPairList = New RollingPointPairList(PointPairCapacity)
        End Sub

        ''' <summary>
        ''' Same as the overload but reuses the capacity already stored, dropping all buffered
        ''' points by replacing the list.
        ''' </summary>
        Public Sub reinitPointPairList()
            ' Initializes RollingPointPairList
            lstParamRollingPairList = New RollingPointPairList(PointPairCapacity)

        End Sub

        ''' <summary>
        ''' Empties the existing list in place, unlike reinitPointPairList, so holders of this
        ''' instance see the emptied buffer.
        ''' </summary>
        Public Sub clearPointPairList()
            lstParamRollingPairList.Clear()
        End Sub

        ''' <summary>
        ''' Once the ZedGraph rolling list is full, each Add overwrites its oldest point, so only
        ''' the latest PointPairCapacity samples are kept.
        ''' </summary>
        Public Sub addPointToPointPairList(oPoint As PointPair)
            lstParamRollingPairList.Add(oPoint)
        End Sub

        ' ---------------------
        ' Curve type, x and y identifiers, ...
        ' ---------------------

        Public Enum enCurveType
            ''' <summary>
            ''' Values 0 to 2 match the actuator numbers tested in CurveType; PRIMARY and OTHER sit
            ''' apart at 10 and 11.
            ''' </summary>
            ACTUATOR0 = 0
            ACTUATOR1 = 1
            ACTUATOR2 = 2
            PRIMARY = 10
            OTHER = 11
        End Enum

        Public ReadOnly Property CurveType() As enCurveType
            Get
                ' And does not short-circuit, so both sides are always evaluated and
                ' DriveTestParameter must not be Nothing. Worked cases: PrimaryYAxis True with
                ' actuator -1 gives PRIMARY, PrimaryYAxis True with actuator 1 gives ACTUATOR1,
                ' and PrimaryYAxis False with actuator -1 falls to Case Else and gives OTHER.
                If PrimaryYAxis And DriveTestParameter.Actuator < 0 Then
                    Return enCurveType.PRIMARY
                Else
                    Select Case DriveTestParameter.Actuator
                        Case 0
                            Return enCurveType.ACTUATOR0
                        Case 1
                            Return enCurveType.ACTUATOR1
                        Case 2
                            Return enCurveType.ACTUATOR2
                        Case Else
                            Return enCurveType.OTHER
                    End Select
                End If
            End Get
        End Property

        Public Property IsErrorParameter() As Boolean 'V1.0.011
            Get
                Return bErrorParameter
            End Get
            Set(value As Boolean)
                bErrorParameter = value
            End Set
        End Property

        Public Property IsAutoMoveParameter() As Boolean 'V1.0.011
            Get
                Return bAutoMoveParameter
            End Get
            Set(value As Boolean)
                bAutoMoveParameter = value
            End Set
        End Property

        Public ReadOnly Property CurveName() As String
            Get
                Return DriveTestParameter.ShortName
            End Get
        End Property

        Public ReadOnly Property AxisName() As String
            Get
                ' The unit is appended in brackets only when it is non-empty: axis "Position" with
                ' unit "mm" gives "Position [mm]", and with unit "" gives "Position". A Nothing
                ' unit throws on .Length.
                Return DriveTestParameter.AxisName & CStr(IIf(DriveTestParameter.Unit.Length > 0, " [" & DriveTestParameter.Unit & "]", "")).ToString
            End Get
        End Property

        Public ReadOnly Property AxisScope() As String
            Get
                Return AxisName
            End Get
        End Property

        Public Property PrimaryYAxis() As Boolean
            Get
                Return bPrimaryYAxis
            End Get
            Set(ByVal value As Boolean)
                bPrimaryYAxis = value
            End Set
        End Property

        ' ---------------------
        ' Drive test parameter
        ' ---------------------

        Public ReadOnly Property IXCPDAQParameter() As Global.GarroVik.Communication.DAQ.XCP.IXCPDAQParameter Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.IXCPDAQParameter
            Get
                Return oDriveTestParameter
            End Get
        End Property

        Public Property DriveTestParameter() As ObjectData.clsDriveTestParameter
            Get
                Return oDriveTestParameter
            End Get
            Set(ByVal value As ObjectData.clsDriveTestParameter)
                ' Mirrors the parameter's name, ID and firmware ID into the persisted base fields
                ' so that the stored record and ToString refer to this parameter; assigning
                ' Nothing throws on the next line.
                oDriveTestParameter = value
                DriveTestParameterName = oDriveTestParameter.ParameterName
                FK_DriveTestParameterID = oDriveTestParameter.ID
                FK_FirmwareID = oDriveTestParameter.FK_FirmwareID
            End Set
        End Property

        ' ---------------------
        ' Statistics
        ' ---------------------

        Public Property StatisticalMeasurementSDictAll() As Utilities.clsStatisticalSortedDictionary ' V1.0.159
            Get
                Return sdicStatisticalMeasurementsAll
            End Get
            Set(ByVal value As Utilities.clsStatisticalSortedDictionary)
                sdicStatisticalMeasurementsAll = value
            End Set
        End Property

        Public Property StatisticalMeasurementSDictUp() As Utilities.clsStatisticalSortedDictionary ' V1.0.159
            Get
                Return sdicStatisticalMeasurementsUp
            End Get
            Set(ByVal value As Utilities.clsStatisticalSortedDictionary)
                sdicStatisticalMeasurementsUp = value
            End Set
        End Property

        Public Property StatisticalMeasurementSDictDown() As Utilities.clsStatisticalSortedDictionary ' V1.0.159
            Get
                Return sdicStatisticalMeasurementsDown
            End Get
            Set(ByVal value As Utilities.clsStatisticalSortedDictionary)
                sdicStatisticalMeasurementsDown = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the statistics dictionary of the given direction (all directions if NONE or not defined)
        ''' </summary>
        ''' <param name="oDir"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getStatisticalMeasurementSDict(oDir As enAutoMoveCurrentDirection) As Utilities.clsStatisticalSortedDictionary
            ' NONE and any value outside the enum both map to the all-directions dictionary, so
            ' callers always get a dictionary back even for an unexpected direction.
            Select Case oDir
                Case enAutoMoveCurrentDirection.NONE : Return StatisticalMeasurementSDictAll
                Case enAutoMoveCurrentDirection.UP : Return StatisticalMeasurementSDictUp
                Case enAutoMoveCurrentDirection.DOWN : Return StatisticalMeasurementSDictDown
                Case Else : Return StatisticalMeasurementSDictAll 'Not defined -> return all
            End Select
        End Function

        ''' <summary>
        ''' True only when the chosen dictionary exists and holds at least one entry; a dictionary
        ''' set to Nothing through a setter simply reports False.
        ''' </summary>
        Public Function hasStatisticalMeasurementsDict(oDir As enAutoMoveCurrentDirection) As Boolean
            Select Case oDir
                Case enAutoMoveCurrentDirection.NONE : Return (StatisticalMeasurementSDictAll IsNot Nothing AndAlso StatisticalMeasurementSDictAll.Count > 0)
                Case enAutoMoveCurrentDirection.UP : Return (StatisticalMeasurementSDictUp IsNot Nothing AndAlso StatisticalMeasurementSDictUp.Count > 0)
                Case enAutoMoveCurrentDirection.DOWN : Return (StatisticalMeasurementSDictDown IsNot Nothing AndAlso StatisticalMeasurementSDictDown.Count > 0)
                Case Else : Return (StatisticalMeasurementSDictAll IsNot Nothing AndAlso StatisticalMeasurementSDictAll.Count > 0) 'Not defined -> return all 
            End Select
        End Function

        ''' <summary>
        ''' Adds new point to statistical dictionary. PROD / Delta percentage
        ''' </summary>
        ''' <param name="oDir">possible values UP,DOWN,NONE</param>
        ''' <param name="dblTime"></param>
        ''' <param name="dblValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function addStatistics(oDir As enAutoMoveCurrentDirection, dblTime As Double, dblValue As Double) As Boolean
            ' Every sample is first offered to the all-directions dictionary and then, for UP or
            ' DOWN, to that direction's dictionary, so the keys added here end up in both. A
            ' timestamp already present is skipped and its first value is kept. The result
            ' reflects only the last dictionary tried. For example, if 1.5 is already in All but
            ' not in Up, a call with UP adds it to Up and returns True; the same call with NONE
            ' returns False.
            Dim bRet As Boolean = False
            If Not StatisticalMeasurementSDictAll.ContainsKey(dblTime) Then
                StatisticalMeasurementSDictAll.Add(dblTime, dblValue)
                bRet = True
            End If
            ' bRet is reset here, so for a direction the return value ignores whether the All
            ' dictionary was extended.
            If oDir <> enAutoMoveCurrentDirection.NONE Then
                bRet = False
                Dim d As Utilities.clsStatisticalSortedDictionary = getStatisticalMeasurementSDict(oDir) 'V1.0.059
                If Not d.ContainsKey(dblTime) Then
                    d.Add(dblTime, dblValue)
                    bRet = True
                End If
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Same rules as the time/value overload, with X taken as the timestamp key and Y as the
        ''' value.
        ''' </summary>
        Public Function addStatistics(oDir As enAutoMoveCurrentDirection, oPPair As PointPair) As Boolean
            Dim bRet As Boolean = False
            If Not StatisticalMeasurementSDictAll.ContainsKey(oPPair.X) Then
                StatisticalMeasurementSDictAll.Add(oPPair.X, oPPair.Y)
                bRet = True
            End If
            If oDir <> enAutoMoveCurrentDirection.NONE Then
                bRet = False
                Dim d As Utilities.clsStatisticalSortedDictionary = getStatisticalMeasurementSDict(oDir) 'V1.0.059
                If Not d.ContainsKey(oPPair.X) Then
                    d.Add(oPPair.X, oPPair.Y)
                    bRet = True
                End If
            End If
            Return bRet
        End Function

        ''' <summary>
        ''' Assigns new instances instead of clearing in place, so dictionaries obtained earlier
        ''' through getStatisticalMeasurementSDict keep their old contents.
        ''' </summary>
        Public Sub clearStatistics()
            StatisticalMeasurementSDictAll = New Utilities.clsStatisticalSortedDictionary
            StatisticalMeasurementSDictUp = New Utilities.clsStatisticalSortedDictionary
            StatisticalMeasurementSDictDown = New Utilities.clsStatisticalSortedDictionary
        End Sub

        ''' <summary>
        ''' Used both to pick a statistics dictionary here and as the direction passed to range
        ''' checks and to ranges built in the base class.
        ''' </summary>
        Public Enum enAutoMoveCurrentDirection
            NONE = 0
            UP = 1
            DOWN = 2
        End Enum

        ' -----------------------------
        ' Measurement information
        ' -----------------------------

        'V1.0.107J

        ''' <summary>
        ''' Unused
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property DAQListIndex() As Integer Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.DAQListIndex
            Get
                Return iDAQListIndex
            End Get
            Set(ByVal value As Integer)
                iDAQListIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Continuous list number of parameter in ODT set. BGND ODTs are before fgnd ODTs.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ODTListNumber() As Integer Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.ODTListNumber
            Get
                Return iODTListNumber
            End Get
            Set(ByVal value As Integer)
                iODTListNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Continuous number of measurement in ODT entry 0 ... 7
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ODTEntryNumber() As Integer Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.ODTEntryNumber
            Get
                Return iODTEntryNumber
            End Get
            Set(ByVal value As Integer)
                iODTEntryNumber = value
            End Set
        End Property

        ''' <summary>
        ''' Byte index in ODT entry0 ... ODT_ENTRY_SIZE_DAQ
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ODTEntryByteIndex() As Integer Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.ODTEntryByteIndex
            Get
                Return iODTEntryByteIndex
            End Get
            Set(ByVal value As Integer)
                iODTEntryByteIndex = value
            End Set
        End Property

        ' V1.0.107J
        ReadOnly Property ODTEntryByteCount(ByVal iGranularityODTEntrySize_DAQ As Integer) As Integer
            Get
                ' Takes the larger of the parameter's used bytes and the ODT entry granularity: 2
                ' used bytes with granularity 4 gives 4, and 8 used bytes with granularity 4 gives
                ' 8.
                Return CInt(IIf(IXCPDAQParameter.UsedBytes >= iGranularityODTEntrySize_DAQ, IXCPDAQParameter.UsedBytes, iGranularityODTEntrySize_DAQ))
            End Get
        End Property

        Public Function GetODTEntryByteCount(ByVal iGranularityODTEntrySize_DAQ As Integer) As Integer Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.GetODTEntryByteCount
            Return ODTEntryByteCount(iGranularityODTEntrySize_DAQ)
        End Function

        Public Overrides Function ToString() As String Implements Global.GarroVik.Communication.DAQ.XCP.IXCPDAQMeasurement.ToString
            ' When a name has been mirrored from the parameter, the base ToString adds "*" if any
            ' range is defined, for example "Speed*". Otherwise the name is taken from the
            ' parameter directly, or "" when there is none.
            If DriveTestParameterName <> "" Then
                Return MyBase.ToString
            Else
                If IXCPDAQParameter Is Nothing Then Return ""
                Return IXCPDAQParameter.ParameterName
            End If
        End Function

        Public Overloads Function ToString(ByVal bUnit As Boolean) As String
            If bUnit = True Then
                ' TrimEnd drops the separating space when the unit string is empty, so "Force"
                ' with unit "" gives "Force". This uses ParameterName, whereas ToShortString uses
                ' ShortName, and with bUnit False both fall back to the parameterless ToString.
                Return (IXCPDAQParameter.ParameterName & " " & IXCPDAQParameter.UnitString).TrimEnd(" "c)
            Else
                Return ToString()
            End If
        End Function

        Public Function ToShortString(ByVal bUnit As Boolean) As String
            If bUnit = True Then
                Return (IXCPDAQParameter.ShortName & " " & IXCPDAQParameter.UnitString).TrimEnd(" "c)
            Else
                Return ToString()
            End If
        End Function

    End Class

    'Database object representing m_drivetestmeasurement
    <Serializable()> <SQLDBXMLStore.clsClassDescriptor(SQLDBXMLStore.enTableNames.DriveTestMeasurement)> Public Class clsDriveTestMeasurementBaseV2
        Implements SQLDBXMLStore.ISerializationInterface

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds a V2 object from an old V1 record by copying its identity and converting its
        ''' min/max pairs into range entries.
        ''' </summary>
        Public Sub New(ByVal oDeprecatedMeasurementBaseParameterV1 As clsDriveTestMeasurementBaseV1)
            MyBase.New()
            setRangeValues(oDeprecatedMeasurementBaseParameterV1)
        End Sub

        ''' <summary>
        ''' These fields start at -1, the same default declared in the field descriptors below. The
        ''' Shared object fields that follow hold no data here; their attributes declare the
        ''' foreign-key links to the Firmware and DriveTestParameter tables through their ID
        ''' columns.
        ''' </summary>
        Private intID As Integer = -1
        Private intFK_FirmwareID As Integer = -1
        <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", SQLDBXMLStore.enTableNames.Firmware, SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFKFirmware As Object
        Private intFKDriveTestParameterID As Integer = -1
        <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DriveTestParameterID", SQLDBXMLStore.enTableNames.DriveTestParameter, SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFKDriveTestParameter As Object
        Private strDriveTestParameterName As String = ""
        ''' <summary>
        ''' The field initializer gives every instance its own empty collection, so RangeCollection
        ''' is never Nothing unless the setter is given Nothing.
        ''' </summary>
        Private oRangeCollection As New clsDriveTestRangeCollection

        <SQLDBXMLStore.clsFieldDescriptor("ID", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.DriveTestMeasurement, True)>
        Public Property ID As Integer
            Get
                Return intID
            End Get
            Set(value As Integer)
                intID = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.DriveTestMeasurement, True)>
        Public Property FK_FirmwareID As Integer
            Get
                Return intFK_FirmwareID
            End Get
            Set(value As Integer)
                intFK_FirmwareID = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("FK_DriveTestParameterID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.DriveTestMeasurement, True)>
        Public Property FK_DriveTestParameterID As Integer
            Get
                Return intFKDriveTestParameterID
            End Get
            Set(value As Integer)
                intFKDriveTestParameterID = value
            End Set
        End Property

        ''' <summary>
        ''' This field is used to backup ODIR signal names.
        ''' Short name only.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <SQLDBXMLStore.clsFieldDescriptor("DriveTestParameterName", GetType(String), "", False, SQLDBXMLStore.enTableNames.DriveTestMeasurement, False)>
        Public Property DriveTestParameterName As String
            Get
                Return strDriveTestParameterName
            End Get
            Set(value As String)
                strDriveTestParameterName = value
            End Set
        End Property

        Public Property RangeCollection() As clsDriveTestRangeCollection
            Get
                Return oRangeCollection
            End Get
            Set(value As clsDriveTestRangeCollection)
                oRangeCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Both overloads hand the check to RangeCollection. The ByRef arguments are filled by the
        ''' collection, which tells the caller which range applied and on which side the value left
        ''' tolerance.
        ''' </summary>
        Public Function isOptRangeLimitExceeded(ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, ByVal dblTime As Double, ByVal dblValue As Double, ByRef oInterpolatedRange As clsDriveTestRange, ByRef oOutOfToleranceDir As clsDriveTestRangeCollection.enOutOfToleranceDir) As Boolean
            Return RangeCollection.isOptRangeLimitExceeded(oDir, dblTime, dblValue, oInterpolatedRange, oOutOfToleranceDir)
        End Function

        Public Function isOptRangeLimitExceeded(ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, ByVal dblTime As Double, ByVal dblValue As Double, ByRef oOutOfToleranceDir As clsDriveTestRangeCollection.enOutOfToleranceDir) As Boolean
            Return RangeCollection.isOptRangeLimitExceeded(oDir, dblTime, dblValue, oOutOfToleranceDir)
        End Function

        ''' <summary>
        ''' Replaces the collection rather than emptying it, so a collection shared through
        ''' setRangeValues(V2) keeps its ranges for the other object.
        ''' </summary>
        Public Sub clearRanges()
            oRangeCollection = New clsDriveTestRangeCollection
        End Sub

        ''' <summary>
        ''' Returns clone of this object without the ranges...
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function cloneToCleanMeasurementParameter() As clsDriveTestMeasurementBaseV2
            ' The clone is the base type, so only the four persisted fields are copied. It gets
            ' its own empty range collection and carries no parameter, buffer or statistics from a
            ' derived instance.
            Dim oClone As New clsDriveTestMeasurementBaseV2
            oClone.ID = Me.ID
            oClone.FK_FirmwareID = Me.FK_FirmwareID
            oClone.FK_DriveTestParameterID = Me.FK_DriveTestParameterID
            oClone.DriveTestParameterName = Me.DriveTestParameterName
            oClone.clearRanges()
            Return oClone
        End Function

        Public Sub setRangeValues(oDTM As clsDriveTestMeasurementBaseV1)
            Me.ID = oDTM.ID
            Me.FK_FirmwareID = oDTM.FK_FirmwareID
            Me.FK_DriveTestParameterID = oDTM.FK_DriveTestParameterID
            Me.DriveTestParameterName = oDTM.DriveTestParameterName
            clearRanges()
            ' Each old min/max pair becomes one range with direction NONE, but only if at least
            ' one bound is non-zero. For example, average 0..5 becomes an AVERAGE range 0..5,
            ' while 0..0 adds nothing. The range takes the ID just copied from oDTM.
            If oDTM.MinOptimalRange <> 0 Or oDTM.MaxOptimalRange <> 0 Then
                RangeCollection.Add(New clsDriveTestRange(ID, oDTM.FK_DriveTestParameterID, clsDriveTestRange.enRangeType.OPTIMALRANGE, clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE, oDTM.MinOptimalRange, oDTM.MaxOptimalRange))
            End If
            If oDTM.MinAverageRange <> 0 Or oDTM.MaxAverageRange <> 0 Then
                RangeCollection.Add(New clsDriveTestRange(ID, oDTM.FK_DriveTestParameterID, clsDriveTestRange.enRangeType.AVERAGE, clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE, oDTM.MinAverageRange, oDTM.MaxAverageRange))
            End If
            If oDTM.MinStdDevRange <> 0 Or oDTM.MaxStdDevRange <> 0 Then
                RangeCollection.Add(New clsDriveTestRange(ID, oDTM.FK_DriveTestParameterID, clsDriveTestRange.enRangeType.STDDEV, clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE, oDTM.MinStdDevRange, oDTM.MaxStdDevRange))
            End If
        End Sub

        Public Sub setRangeValues(oDTM As clsDriveTestMeasurementBaseV2)
            Me.ID = oDTM.ID
            Me.FK_FirmwareID = oDTM.FK_FirmwareID
            Me.FK_DriveTestParameterID = oDTM.FK_DriveTestParameterID
            Me.DriveTestParameterName = oDTM.DriveTestParameterName
            ' The collection is shared, not copied, so adding or removing ranges on either object
            ' changes both.
            Me.RangeCollection = oDTM.RangeCollection
        End Sub

        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            ' The order is required: the measurement's own XML comes first, then one element per
            ' range, and the closing tag is appended last so the ranges sit inside the
            ' measurement's element.
            Dim sb As New Text.StringBuilder
            'V1.0.113 
            sb.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsDriveTestMeasurementBaseV2)(Me, Nothing, Nothing, Nothing, False, False))

            ' Appending ranges to XML
            sb.Append(GarroVik.SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDriveTestRange)(RangeCollection))

            ' Appending close tag to XML
            sb.Append(GarroVik.SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(GetType(clsDriveTestMeasurementBaseV2)))
            Return sb.ToString

        End Function

        'V1.0.159
        Public Overrides Function ToString() As String
            ' The "*" suffix marks a measurement that has at least one range defined, for example
            ' "Speed*" versus "Speed".
            Return Me.DriveTestParameterName & CStr(IIf(RangeCollection.hasAnyRangeDefined, "*", ""))
        End Function
    End Class

End Namespace
