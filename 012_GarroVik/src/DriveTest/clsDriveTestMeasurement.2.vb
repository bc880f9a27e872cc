' Wraps one drive test parameter as an XCP DAQ measurement that can be plotted and evaluated. The
' parameter object supplies names, units and the actuator number, and assigning it also copies its
' name, ID and firmware key into the persisted base record. Incoming samples go two ways: into a
' ZedGraph rolling point list for display, and into time-keyed statistics dictionaries split into
' all samples and samples taken while moving up or down. The DAQ list and ODT positions are plain
' slots that the XCP layer fills and reads through the interface.
Imports Garrovik.Tools.Utilities
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.ObjectData
Imports ZedGraph

Namespace DriveTest

    Public Class clsDriveTestMeasurement
        Inherits clsDriveTestMeasurementBaseV2
        Implements Communication.IXCPDAQMeasurement

        Public Enum enCurveType
            ACTUATOR0 = 0
            ACTUATOR1 = 1
            ACTUATOR2 = 2
            PRIMARY = 10
            OTHER = 11
        End Enum

        Public Enum enAutoMoveCurrentDirection As Integer
            NONE = 0
            UP = 1
            DOWN = 2
        End Enum

        Private oDriveTestParameter As clsDriveTestParameter
        ''' <summary>
        ''' Keyed by sample time; All receives every new time, Up and Down only samples tagged with
        ''' that direction.
        ''' </summary>
        Private sdicStatisticalMeasurementsAll As clsStatisticalSortedDictionary
        Private sdicStatisticalMeasurementsUp As clsStatisticalSortedDictionary
        Private sdicStatisticalMeasurementsDown As clsStatisticalSortedDictionary

        Private lstParamRollingPairList As RollingPointPairList
        ''' <summary>
        ''' Capacity used whenever no positive capacity has been set; a RollingPointPairList drops
        ''' its oldest points once this many are held.
        ''' </summary>
        Private Const C_ROLLINGPOINTPAIRLIST_SHOWTIME_CAPACITY As Integer = 15000
        ''' <summary>
        ''' -1 means unset; any value of zero or less makes PointPairCapacity fall back to the 15000
        ''' default.
        ''' </summary>
        Private intPointPairCapacity As Integer = -1

        ''' <summary>
        ''' Position of this measurement in the XCP DAQ layout, kept for the communication layer
        ''' through the interface properties below.
        ''' </summary>
        Private iDAQListIndex As Integer = 0
        Private iODTListNumber As Integer = 0
        Private iODTEntryNumber As Integer = 0
        Private iODTEntryByteIndex As Integer = 0

        Private bPrimaryYAxis As Boolean = False
        Private bErrorParameter As Boolean = False

        Private bAutoMoveParameter As Boolean = False

        ''' <summary>
        ''' Field initializers run right after MyBase.New, so intPointPairCapacity is still -1 here
        ''' and the new rolling list gets the default capacity of 15000.
        ''' </summary>
        Public Sub New(ByVal oDriveTestParam As clsDriveTestParameter)
            MyBase.New()
            StatisticalMeasurementSDictAll = New clsStatisticalSortedDictionary
            StatisticalMeasurementSDictUp = New clsStatisticalSortedDictionary
            StatisticalMeasurementSDictDown = New clsStatisticalSortedDictionary
            lstParamRollingPairList = New RollingPointPairList(Me.PointPairCapacity)
            ' Assigned last; the setter reads the parameter's name, ID and firmware key at once,
            ' so oDriveTestParam must not be Nothing.
            DriveTestParameter = oDriveTestParam
        End Sub

        ''' <summary>
        ''' Takes the caller's rolling list instead of creating one; PointPairCapacity is not taken
        ''' from that list and stays at its default, which only matters if reinitPointPairList is
        ''' called later.
        ''' </summary>
        Public Sub New(ByVal oDriveTestParam As clsDriveTestParameter, ByVal lstPointPairList As RollingPointPairList)
            MyBase.New()
            StatisticalMeasurementSDictAll = New clsStatisticalSortedDictionary
            StatisticalMeasurementSDictUp = New clsStatisticalSortedDictionary
            StatisticalMeasurementSDictDown = New clsStatisticalSortedDictionary
            lstParamRollingPairList = lstPointPairList
            DriveTestParameter = oDriveTestParam
        End Sub

        Public Property RollingPointPairList As RollingPointPairList
            Get
                Return lstParamRollingPairList
            End Get
            Set(ByVal value As RollingPointPairList)
                lstParamRollingPairList = value
            End Set
        End Property

        ''' <summary>
        ''' Example: after PointPairCapacity = 0 the getter still returns 15000; after 5000 it
        ''' returns 5000.
        ''' </summary>
        Public Property PointPairCapacity As Integer
            Get
                Return IIf(intPointPairCapacity <= 0, C_ROLLINGPOINTPAIRLIST_SHOWTIME_CAPACITY, intPointPairCapacity)
            End Get
            Set(ByVal value As Integer)
                intPointPairCapacity = value
            End Set
        End Property

        ''' <summary>
        ''' Stores the capacity first and then builds a new, empty list from the getter, so
        ''' intCapacity &lt;= 0 yields a 15000-point list; points in the old list are not carried
        ''' over.
        ''' </summary>
        Public Sub reinitPointPairList(ByVal intCapacity As Integer)
            PointPairCapacity = intCapacity
            Me.lstParamRollingPairList = New RollingPointPairList(PointPairCapacity)
        End Sub

        ''' <summary>
        ''' Rebuilds an empty list with the current capacity; needed after changing
        ''' PointPairCapacity, since the setter alone does not resize the existing list.
        ''' </summary>
        Public Sub reinitPointPairList()
            Me.lstParamRollingPairList = New RollingPointPairList(PointPairCapacity)
        End Sub

        Public Sub clearPointPairList()
            Me.lstParamRollingPairList.Clear()
        End Sub

        Public Sub addPointToPointPairList(ByVal oPoint As PointPair)
            lstParamRollingPairList.Add(oPoint)
        End Sub

        ''' <summary>
        ''' PRIMARY is returned only when the curve is on the primary Y axis and the parameter's
        ''' actuator is negative; otherwise actuators 0 to 2 map to their own type and every other
        ''' actuator number, negative ones included, gives OTHER. Example: PrimaryYAxis True with
        ''' Actuator 1 gives ACTUATOR1.
        ''' </summary>
        Public ReadOnly Property CurveType As enCurveType
            Get
                If Me.PrimaryYAxis And Me.DriveTestParameter.Actuator < 0 Then
                    Return enCurveType.PRIMARY
                Else
                    Select Case Me.DriveTestParameter.Actuator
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

        Public Property IsErrorParameter As Boolean
            Get
                Return bErrorParameter
            End Get
            Set(ByVal value As Boolean)
                bErrorParameter = value
            End Set
        End Property

        Public Property IsAutoMoveParameter As Boolean
            Get
                Return bAutoMoveParameter
            End Get
            Set(ByVal value As Boolean)
                bAutoMoveParameter = value
            End Set
        End Property

        Public ReadOnly Property CurveName As String
            Get
                Return Me.DriveTestParameter.ShortName
            End Get
        End Property

        ''' <summary>
        ''' Appends the unit in brackets only when it is non-empty, e.g. axis Speed with unit rpm
        ''' gives "Speed [rpm]"; Unit must not be Nothing because its Length is read.
        ''' </summary>
        Public ReadOnly Property AxisName As String
            Get
                Return Me.DriveTestParameter.AxisName & IIf(Me.DriveTestParameter.Unit.Length > 0, " [" & Me.DriveTestParameter.Unit & "]", "").ToString
            End Get
        End Property

        Public ReadOnly Property AxisScope As String
            Get
                Return Me.AxisName
            End Get
        End Property


        Public Property PrimaryYAxis As Boolean
            Get
                Return bPrimaryYAxis
            End Get
            Set(ByVal value As Boolean)
                bPrimaryYAxis = value
            End Set
        End Property


        Public ReadOnly Property IXCPDAQParameter As Communication.IXCPDAQParameter Implements Communication.IXCPDAQMeasurement.IXCPDAQParameter
            Get
                Return oDriveTestParameter
            End Get
        End Property

        Public Property DriveTestParameter As clsDriveTestParameter
            Get
                Return oDriveTestParameter
            End Get
            Set(ByVal value As clsDriveTestParameter)
                ' Assigning a parameter keeps the base record's name and keys in step with it; the
                ' parameter cannot be changed without overwriting them.
                oDriveTestParameter = value
                Me.DriveTestParameterName = oDriveTestParameter.ParameterName
                Me.FK_DriveTestParameterID = oDriveTestParameter.ID
                Me.FK_FirmwareID = oDriveTestParameter.FK_FirmwareID
            End Set
        End Property

        Public Property StatisticalMeasurementSDictAll As clsStatisticalSortedDictionary
            Get
                Return sdicStatisticalMeasurementsAll
            End Get
            Set(ByVal value As clsStatisticalSortedDictionary)
                sdicStatisticalMeasurementsAll = value
            End Set
        End Property

        Public Property StatisticalMeasurementSDictUp As clsStatisticalSortedDictionary
            Get
                Return sdicStatisticalMeasurementsUp
            End Get
            Set(ByVal value As clsStatisticalSortedDictionary)
                sdicStatisticalMeasurementsUp = value
            End Set
        End Property

        Public Property StatisticalMeasurementSDictDown As clsStatisticalSortedDictionary
            Get
                Return sdicStatisticalMeasurementsDown
            End Get
            Set(ByVal value As clsStatisticalSortedDictionary)
                sdicStatisticalMeasurementsDown = value
            End Set
        End Property

        ''' <summary>
        ''' NONE and any value outside the enum fall back to the All dictionary.
        ''' </summary>
        Public Function getStatisticalMeasurementSDict(ByVal oDir As enAutoMoveCurrentDirection) As clsStatisticalSortedDictionary
            Select Case oDir
                Case enAutoMoveCurrentDirection.NONE
                    Return Me.StatisticalMeasurementSDictAll
                Case enAutoMoveCurrentDirection.UP
                    Return Me.StatisticalMeasurementSDictUp
                Case enAutoMoveCurrentDirection.DOWN
                    Return Me.StatisticalMeasurementSDictDown
            End Select
            Return Me.StatisticalMeasurementSDictAll
        End Function

        ''' <summary>
        ''' True only when the selected dictionary exists and holds at least one sample; unknown
        ''' directions check the All dictionary, matching getStatisticalMeasurementSDict.
        ''' </summary>
        Public Function hasStatisticalMeasurementsDict(ByVal oDir As enAutoMoveCurrentDirection) As Boolean
            Select Case oDir
                Case enAutoMoveCurrentDirection.NONE
                    Return Not (Me.StatisticalMeasurementSDictAll Is Nothing) AndAlso Me.StatisticalMeasurementSDictAll.Count > 0
                Case enAutoMoveCurrentDirection.UP
                    Return Not (Me.StatisticalMeasurementSDictUp Is Nothing) AndAlso Me.StatisticalMeasurementSDictUp.Count > 0
                Case enAutoMoveCurrentDirection.DOWN
                    Return Not (Me.StatisticalMeasurementSDictDown Is Nothing) AndAlso Me.StatisticalMeasurementSDictDown.Count > 0
            End Select
            Return Not (Me.StatisticalMeasurementSDictAll Is Nothing) AndAlso Me.StatisticalMeasurementSDictAll.Count > 0
        End Function

        ''' <summary>
        ''' Samples are keyed by time and the first value for a time wins; a repeated time is
        ''' ignored, not overwritten. Every call offers the sample to the All dictionary, and UP or
        ''' DOWN also to that direction's dictionary. With NONE the result says whether All took the
        ''' sample, with a direction only whether the direction dictionary did. Example: time 1.5
        ''' already in All but not in Up, called with UP, leaves All unchanged, adds to Up and
        ''' returns True.
        ''' </summary>
        Public Function addStatistics(ByVal oDir As enAutoMoveCurrentDirection, _
                                      ByVal dblTime As Double, ByVal dblValue As Double) As Boolean
            Dim bReturn As Boolean = False

            If Not Me.StatisticalMeasurementSDictAll.ContainsKey(dblTime) Then
                Me.StatisticalMeasurementSDictAll.Add(dblTime, dblValue)
                bReturn = True
            End If
            ' Resetting here makes the result independent of whether All accepted the sample.
            If oDir <> enAutoMoveCurrentDirection.NONE Then
                bReturn = False
                With getStatisticalMeasurementSDict(oDir)
                    If Not .ContainsKey(dblTime) Then
                        .Add(dblTime, dblValue)
                        bReturn = True
                    End If
                End With
            End If
            Return bReturn
        End Function

        ''' <summary>
        ''' Same rules as the time/value overload, with X as the time key and Y as the value.
        ''' </summary>
        Public Function addStatistics(ByVal oDir As enAutoMoveCurrentDirection, _
                                      ByVal oPPair As PointPair) As Boolean
            Dim bReturn As Boolean = False

            If Not Me.StatisticalMeasurementSDictAll.ContainsKey(oPPair.X) Then
                Me.StatisticalMeasurementSDictAll.Add(oPPair.X, oPPair.Y)
                bReturn = True
            End If
            If oDir <> enAutoMoveCurrentDirection.NONE Then
                bReturn = False
                With getStatisticalMeasurementSDict(oDir)
                    If Not .ContainsKey(oPPair.X) Then
                        .Add(oPPair.X, oPPair.Y)
                        bReturn = True
                    End If
                End With
            End If
            Return bReturn
        End Function

        ''' <summary>
        ''' Replaces all three dictionaries with new empty ones; references obtained earlier from
        ''' the getters keep the old samples.
        ''' </summary>
        Public Sub clearStatistics()
            StatisticalMeasurementSDictAll = New clsStatisticalSortedDictionary
            StatisticalMeasurementSDictUp = New clsStatisticalSortedDictionary
            StatisticalMeasurementSDictDown = New clsStatisticalSortedDictionary
        End Sub

        Public Property DAQListIndex As Integer Implements Communication.IXCPDAQMeasurement.DAQListIndex
            Get
                Return iDAQListIndex
            End Get
            Set(ByVal value As Integer)
                iDAQListIndex = value
            End Set
        End Property

        Public Property ODTListNumber As Integer Implements Communication.IXCPDAQMeasurement.ODTListNumber
            Get
                Return iODTListNumber
            End Get
            Set(ByVal value As Integer)
                iODTListNumber = value
            End Set
        End Property

        Public Property ODTEntryNumber As Integer Implements Communication.IXCPDAQMeasurement.ODTEntryNumber
            Get
                Return iODTEntryNumber
            End Get
            Set(ByVal value As Integer)
                iODTEntryNumber = value
            End Set
        End Property

        Public Property ODTEntryByteIndex As Integer Implements Communication.IXCPDAQMeasurement.ODTEntryByteIndex
            Get
                Return iODTEntryByteIndex
            End Get
            Set(ByVal value As Integer)
                iODTEntryByteIndex = value
            End Set
        End Property


        ''' <summary>
        ''' Rounds the entry size up to the DAQ granularity by returning the larger of the
        ''' parameter's used bytes and the granularity, e.g. 2 used bytes with granularity 4 gives
        ''' 4, while 6 used bytes gives 6.
        ''' </summary>
        Public ReadOnly Property ODTEntryByteCount(ByVal iGranularityODTEntrySize_DAQ As Integer) As Integer Implements Communication.IXCPDAQMeasurement.ODTEntryByteCount
            Get
                Return IIf(Me.IXCPDAQParameter.UsedBytes >= iGranularityODTEntrySize_DAQ, Me.IXCPDAQParameter.UsedBytes, iGranularityODTEntrySize_DAQ)
            End Get
        End Property

        ''' <summary>
        ''' DriveTestParameterName is normally filled from the parameter, so the base text (name
        ''' plus an asterisk when ranges exist) is the usual result; the parameter's own name is
        ''' used only when that field is empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Me.DriveTestParameterName <> "" Then
                Return MyBase.ToString
            ElseIf Me.IXCPDAQParameter Is Nothing Then
                Return ""
            Else
                Return Me.IXCPDAQParameter.ParameterName
            End If
        End Function

        ''' <summary>
        ''' Joins name and unit and trims the trailing space, so an empty unit yields the bare name;
        ''' unlike ToString() this reads IXCPDAQParameter directly and needs it set.
        ''' </summary>
        Public Overloads Function ToString(ByVal bUnit As Boolean) As String
            If bUnit Then
                Return (Me.IXCPDAQParameter.ParameterName & " " & Me.IXCPDAQParameter.UnitString).TrimEnd(" "c)
            Else
                Return Me.ToString
            End If
        End Function
        ''' <summary>
        ''' Same as ToString(Boolean) but with the short name; without the unit it falls back to the
        ''' full ToString, not to the short name.
        ''' </summary>
        Public Function ToShortString(ByVal bUnit As Boolean) As String
            If bUnit Then
                Return (Me.IXCPDAQParameter.ShortName & " " & Me.IXCPDAQParameter.UnitString).TrimEnd(" "c)
            Else
                Return Me.ToString
            End If
        End Function

    End Class

End Namespace
