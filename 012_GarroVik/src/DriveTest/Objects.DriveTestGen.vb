' Defines two serializable records that map to database tables through descriptor attributes. The
' first is a per-parameter measurement holding six min/max statistic bounds. The second is a
' single range entry keyed by range kind, direction and time. Each field descriptor names a
' property's column and table, and private shared fields exist only to carry foreign-key
' descriptors linking to the firmware, parameter and measurement tables. The range class keeps
' integer column values and enum views in step through paired properties, and it reorders min and
' max when they are read.
Imports Garrovik.SQLDBXMLStore

Namespace DriveTest

#Region "Base classes"

    <Serializable> _
<clsClassDescriptorAttribut(enTableNames.DriveTestMeasurementV1)> _
    Public Class clsDriveTestMeasurementBaseV1 : Implements ISerializationInterface

        ''' <summary>
        ''' Used as the tag name in toXML, so the XML element is named after DriveTestMeasurement
        ''' rather than the V1 table named in the class descriptor.
        ''' </summary>
        Private strTagName4Compatibility As String = enTableNames.DriveTestMeasurement.ToString

        'Primary key fields   
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DriveTestMeasurementV1, True)> _
        Public Property ID() As Integer = -1

        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.DriveTestMeasurementV1, True)> _
        Public Property FK_FirmwareID() As Integer = -1

        ''' <summary>
        ''' Holds no data in the shown code; its attribute declares that FK_FirmwareID refers to the
        ''' ID column of the Firmware table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKFirmware As Object

        <clsFieldDescriptor("FK_DriveTestParameterID", GetType(Integer), -1, False, enTableNames.DriveTestMeasurementV1, True)> _
        Public Property FK_DriveTestParameterID() As Integer = -1

        ''' <summary>
        ''' Unlike the ID and FK columns, this descriptor passes False as its last argument, as do
        ''' all the statistic columns below.
        ''' </summary>
        <clsFieldDescriptor("DriveTestParameterName", GetType(String), "", False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property DriveTestParameterName() As String = ""

        ''' <summary>
        ''' Attribute-only field linking FK_DriveTestParameterID to the ID column of the
        ''' DriveTestParameter table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DriveTestParameterID", enTableNames.DriveTestParameter, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKDriveTestParameter As Object

        'Statistic key fields
        <clsFieldDescriptor("MinOptRange", GetType(Double), 0, False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property MinOptimalRange() As Double

        <clsFieldDescriptor("MaxOptRange", GetType(Double), 0, False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property MaxOptimalRange() As Double

        <clsFieldDescriptor("MinAvgRange", GetType(Double), 0, False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property MinAverageRange() As Double

        <clsFieldDescriptor("MaxAvgRange", GetType(Double), 0, False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property MaxAverageRange() As Double

        <clsFieldDescriptor("MinStdDevRange", GetType(Double), 0, False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property MinStdDevRange() As Double

        <clsFieldDescriptor("MaxStdDevRange", GetType(Double), 0, False, enTableNames.DriveTestMeasurementV1, False)> _
        Public Property MaxStdDevRange() As Double

        ''' <summary>
        ''' Resets all six bounds to 0, the same default their descriptors declare.
        ''' </summary>
        Public Sub clearRanges()

            MinOptimalRange = 0
            MaxOptimalRange = 0

            MinAverageRange = 0
            MaxAverageRange = 0

            MinStdDevRange = 0
            MaxStdDevRange = 0

        End Sub

        ''' <summary>
        ''' Copies identity, foreign keys and parameter name, but returns zeroed bounds. The result
        ''' is always a new instance of this base class.
        ''' </summary>
        Public Function cloneToCleanMeasurementParameter() As clsDriveTestMeasurementBaseV1

            Dim oReturn As New clsDriveTestMeasurementBaseV1
            oReturn.ID = Me.ID
            oReturn.FK_FirmwareID = Me.FK_FirmwareID
            oReturn.FK_DriveTestParameterID = Me.FK_DriveTestParameterID
            oReturn.DriveTestParameterName = Me.DriveTestParameterName

            oReturn.clearRanges()

            Return oReturn

        End Function

        ''' <summary>
        ''' Overwrites the identity and foreign-key fields as well as the bounds, so this object
        ''' takes on the source's database identity. A Nothing argument throws on the first access.
        ''' </summary>
        Public Sub setRangeValues(ByVal oDTM As clsDriveTestMeasurementBaseV1)

            ID = oDTM.ID
            FK_FirmwareID = oDTM.FK_FirmwareID
            FK_DriveTestParameterID = oDTM.FK_DriveTestParameterID
            DriveTestParameterName = oDTM.DriveTestParameterName

            MinOptimalRange = oDTM.MinOptimalRange
            MaxOptimalRange = oDTM.MaxOptimalRange

            MinAverageRange = oDTM.MinAverageRange
            MaxAverageRange = oDTM.MaxAverageRange

            MinStdDevRange = oDTM.MinStdDevRange
            MaxStdDevRange = oDTM.MaxStdDevRange

        End Sub

        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML

            Return clsXmlHelper.getXmlStringFromObject(Me, strTagName4Compatibility, Nothing, Nothing, Nothing, False, True)

        End Function

        ''' <summary>
        ''' Returns the parameter name, so lists and combo boxes that bind this object show that
        ''' name.
        ''' </summary>
        Public Overrides Function ToString() As String

            Return DriveTestParameterName

        End Function

    End Class

#End Region

#Region "Definition Drive Test Range"

    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.DriveTestRange)> _
    Public Class clsDriveTestRange : Implements ISerializationInterface

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DriveTestRange, True)> _
        Public Property ID() As Integer = -1
        'Primary keys fields 

        <clsFieldDescriptor("FK_DriveTestMeasurementID", GetType(Integer), -1, False, enTableNames.DriveTestRange, True)> _
        Public Property FK_DriveTestMeasurementID() As Integer = -1
        'fk_DriveTestMeasurementID fields 

        <clsFieldDescriptor("FK_DriveTestParameterID", GetType(Integer), -1, False, enTableNames.DriveTestRange, True)> _
        Public Property FK_DriveTestParameterID() As Integer = -1
        'fk_DriveTestParameterID fields    

        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DriveTestMeasurementID", enTableNames.DriveTestMeasurement, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKDriveTestMeasurement As Object

        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DriveTestParameterID", enTableNames.DriveTestParameter, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKDriveTestParameter As Object

        ''' <summary>
        ''' Stored as its integer value in the FK_RangeTypeID column through RangeType.
        ''' </summary>
        Public Enum enRangeType As Integer
            OPTIMALRANGE = 0
            STDDEV = 1
            AVERAGE = 2
        End Enum
        Private oRangeType As enRangeType = enRangeType.OPTIMALRANGE
        ''' <summary>
        ''' Initialised from the enum field, so both views start at OPTIMALRANGE (0).
        ''' </summary>
        Private iRangeType As Integer = oRangeType
        ''' <summary>
        ''' RangeType and RangeTypeEn each store their own value and then set the other only when it
        ''' differs. The inequality checks end the mutual calls. For example, setting RangeType to 1
        ''' stores 1, sees RangeTypeEn is 0 and sets it to STDDEV, whose setter finds RangeType
        ''' already 1 and stops.
        ''' </summary>
        <clsFieldDescriptor("FK_RangeTypeID", GetType(Integer), 0, False, enTableNames.DriveTestRange, False)> _
        Public Property RangeType() As Integer
            Get
                Return iRangeType
            End Get
            Set(ByVal iValue As Integer)
                iRangeType = iValue
                If RangeTypeEn <> iValue Then RangeTypeEn = iValue
            End Set
        End Property
        Public Property RangeTypeEn() As enRangeType
            Get
                Return oRangeType
            End Get
            Set(ByVal oValue As enRangeType)
                oRangeType = oValue
                If RangeType <> oValue Then RangeType = oValue 'setting the value of the DB column
            End Set
        End Property

        ''' <summary>
        ''' Direction follows the same paired integer/enum pattern as range type, persisted in
        ''' FK_DirectionID.
        ''' </summary>
        Private oDirection As clsDriveTestMeasurement.enAutoMoveCurrentDirection = clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE
        Private iDirection As Integer = oDirection
        <clsFieldDescriptor("FK_DirectionID", GetType(Integer), 0, False, enTableNames.DriveTestRange, False)> _
        Public Property Direction() As Integer
            Get
                Return iDirection
            End Get
            Set(ByVal iValue As Integer)
                iDirection = iValue
                If DirectionEn <> iValue Then DirectionEn = iValue
            End Set
        End Property
        Public Property DirectionEn() As clsDriveTestMeasurement.enAutoMoveCurrentDirection
            Get
                Return oDirection
            End Get
            Set(ByVal oValue As clsDriveTestMeasurement.enAutoMoveCurrentDirection)
                oDirection = oValue
                If Direction <> oValue Then Direction = oValue 'setting the value of the DB column
            End Set
        End Property

        <clsFieldDescriptor("Time", GetType(Double), 0, False, enTableNames.DriveTestRange, False)> _
        Public Property Time() As Double = 0
        ''' <summary>
        ''' Divides Time by 1000, so a stored Time of 2500 reads as 2.5.
        ''' </summary>
        Public ReadOnly Property TimeInSec() As Double
            Get
                Return Time / 1000
            End Get
        End Property
        <clsFieldDescriptor("MinRange", GetType(Double), 0, False, enTableNames.DriveTestRange, False)> _
      Public Property MinRange() As Double
            Get
                ' MinRange and MaxRange return the smaller and larger of the two stored values,
                ' while the setters store raw values. Setting Min 5 and Max 2 therefore reads back
                ' as Min 2 and Max 5.
                Return IIf(dblMinRange <= dblMaxRange, dblMinRange, dblMaxRange)
            End Get
            Set(ByVal value As Double)
                dblMinRange = value
            End Set
        End Property
        Private dblMinRange As Double = 0
        <clsFieldDescriptor("MaxRange", GetType(Double), 0, False, enTableNames.DriveTestRange, False)> _
        Public Property MaxRange() As Double
            Get
                Return IIf(dblMaxRange >= dblMinRange, dblMaxRange, dblMinRange)
            End Get
            Set(ByVal value As Double)
                dblMaxRange = value
            End Set
        End Property
        Private dblMaxRange As Double = 0

        ''' <summary>
        ''' Separator placed between the fields that ToString joins.
        ''' </summary>
        Private strSeparator As String = " | "

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The order of the min and max assignments does not matter, because the getters normalise
        ''' the pair when read.
        ''' </summary>
        Public Sub New(ByVal iDTMeasurementID As Integer, ByVal iDTParameterID As Integer, _
                       ByVal oType As enRangeType, ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, ByVal dTime As Double, _
                       ByVal dMinRange As Double, ByVal dMaxRange As Double)

            Me.FK_DriveTestMeasurementID = iDTMeasurementID
            Me.FK_DriveTestParameterID = iDTParameterID
            Me.RangeTypeEn = oType
            Me.DirectionEn = oDir
            Me.Time = dTime
            Me.MinRange = dMinRange
            Me.MaxRange = dMaxRange

        End Sub

        ''' <summary>
        ''' Same as the constructor above but fixes Time at 0. Time only takes part in compare and
        ''' ToString for OPTIMALRANGE entries.
        ''' </summary>
        Public Sub New(ByVal iDTMeasurementID As Integer, ByVal iDTParameterID As Integer, _
                      ByVal oType As enRangeType, ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, _
                      ByVal dMinRange As Double, ByVal dMaxRange As Double)

            Me.FK_DriveTestMeasurementID = iDTMeasurementID
            Me.FK_DriveTestParameterID = iDTParameterID
            Me.RangeTypeEn = oType
            Me.DirectionEn = oDir
            Me.Time = 0
            Me.MinRange = dMinRange
            Me.MaxRange = dMaxRange

        End Sub

        ''' <summary>
        ''' Matches on range kind and direction, not on IDs, foreign keys or min/max values. Time
        ''' also has to match for OPTIMALRANGE. An integer stored in the enum outside the three
        ''' named values falls to Case Else and never matches. A Nothing argument throws.
        ''' </summary>
        Public Function compare(ByVal oRange As clsDriveTestRange) As Boolean

            Dim bReturn As Boolean = False
            If Me.RangeTypeEn = oRange.RangeTypeEn Then
                Select Case Me.RangeTypeEn
                    Case enRangeType.OPTIMALRANGE
                        ' Uses the non-short-circuit And, so Time is compared even when the
                        ' directions differ. The result is unchanged.
                        bReturn = Me.DirectionEn = oRange.DirectionEn And Me.Time = oRange.Time
                    Case enRangeType.STDDEV, enRangeType.AVERAGE
                        bReturn = Me.DirectionEn = oRange.DirectionEn
                    Case Else
                        bReturn = False
                End Select
            End If

            Return bReturn

        End Function

        Public Overrides Function ToString() As String

            ' Joins kind, direction, an "@time" part only for OPTIMALRANGE, then MaxRange before
            ' MinRange. The time part is the absolute value zero-padded to five characters with
            ' the sign placed in front. For example, OPTIMALRANGE, NONE, Time -250, Min 1 and Max
            ' 3 give "OPTIMALRANGE | NONE | @-00250 | 3 | 1".
            Return RangeTypeEn.ToString & strSeparator & DirectionEn.ToString & IIf(RangeTypeEn = enRangeType.OPTIMALRANGE, strSeparator & "@" & IIf(Time < 0, "-", "") & Math.Abs(Time).ToString.PadLeft(5, "0"c), "") & strSeparator & CStr(MaxRange) & strSeparator & CStr(MinRange)

        End Function

        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML

            ' Passes no tag name, unlike the measurement class, so the helper receives Nothing in
            ' that position.
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)

        End Function

    End Class

#End Region

End Namespace
