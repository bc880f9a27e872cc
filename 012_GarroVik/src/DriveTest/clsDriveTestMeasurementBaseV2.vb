' Holds the persisted part of a drive test measurement: its own ID, the keys of its firmware and
' drive test parameter, the parameter name and a collection of tolerance ranges. The class and
' field attributes tell SQLDBXMLStore which table and columns these properties map to, and toXML
' writes the record followed by its ranges. Older V1 records, which kept fixed minimum and maximum
' pairs, are turned into range objects by setRangeValues, and the limit checks are handed on to
' the range collection.
Namespace DriveTest
    <Serializable()>
    <SQLDBXMLStore.clsClassDescriptorAttribut(SQLDBXMLStore.enTableNames.DriveTestMeasurement)> _
    Public Class clsDriveTestMeasurementBaseV2
        Implements SQLDBXMLStore.ISerializationInterface

#Region "Klassenfunktionalitäten"

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Unlike the parameterless constructor this one performs the V1 conversion at once; see
        ''' setRangeValues for when a range is created.
        ''' </summary>
        Public Sub New(ByVal oDeprecatedMeasurementBaseParameterV1 As clsDriveTestMeasurementBaseV1)
            setRangeValues(oDeprecatedMeasurementBaseParameterV1)
        End Sub

#End Region

#Region "XML Repräsentation"
        ''' <summary>
        ''' Output order matters: the measurement element, then each range, then the closing tag, so
        ''' the ranges are written before the measurement is closed. The closing tag is always taken
        ''' from this base type, also when called on a subclass.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim sbdr As New System.Text.StringBuilder
            sbdr.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsDriveTestMeasurementBaseV2)(Me, Nothing, Nothing, Nothing, False, False))
            sbdr.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArrayList(Of clsDriveTestRange)(RangeCollection))
            sbdr.Append(SQLDBXMLStore.clsXmlHelper.getClosingTagFromObject(GetType(clsDriveTestMeasurementBaseV2)))
            Return sbdr.ToString
        End Function
#End Region

#Region "Attributs-DBFelder"
        '      if this IDataObject represents an grouping function (e.g. the Firmware Object for DriveTestMeasurement
        '      use the given Attribute to create Foreign Key
        '      But mark it as Scope.ANY
        <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", _
            SQLDBXMLStore.enTableNames.Firmware, _
            SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKFirmware
        ''' <summary>
        ''' Declares FK_DriveTestParameterID as a foreign key to the ID column of the
        ''' DriveTestParameter table, in the same way as the firmware key above.
        ''' </summary>
        <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DriveTestParameterID", _
            SQLDBXMLStore.enTableNames.DriveTestParameter, _
            SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKDriveTestParameter

        ''' <summary>
        ''' -1 marks an ID or key that has not been set.
        ''' </summary>
        Private intID As Integer = -1
        Private intFK_FirmwareID As Integer = -1
        Private intFKDriveTestParameterID As Integer = -1
        Private strDriveTestParameterName As String = ""
        ''' <summary>
        ''' Starts as an empty collection, so RangeCollection is not Nothing unless a caller assigns
        ''' Nothing.
        ''' </summary>
        Private oRangeCollection As New clsDriveTestRangeCollection

        <SQLDBXMLStore.clsFieldDescriptor("ID", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.DriveTestMeasurement, True)> _
        Public Property ID As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.DriveTestMeasurement, True)> _
        Public Property FK_FirmwareID As Integer
            Get
                Return intFK_FirmwareID
            End Get
            Set(ByVal value As Integer)
                intFK_FirmwareID = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("FK_DriveTestParameterID", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.DriveTestMeasurement, True)> _
        Public Property FK_DriveTestParameterID As Integer
            Get
                Return intFKDriveTestParameterID
            End Get
            Set(ByVal value As Integer)
                intFKDriveTestParameterID = value
            End Set
        End Property

        <SQLDBXMLStore.clsFieldDescriptor("DriveTestParameterName", GetType(String), "", False, SQLDBXMLStore.enTableNames.DriveTestMeasurement, False)> _
        Public Property DriveTestParameterName As String
            Get
                Return strDriveTestParameterName
            End Get
            Set(ByVal value As String)
                strDriveTestParameterName = value
            End Set
        End Property
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Both overloads pass everything straight to RangeCollection, which fills the ByRef
        ''' results; this overload also hands back the interpolated range through
        ''' oInterpolatedRange.
        ''' </summary>
        Public Function isOptRangeLimitExceeded(ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, _
                                                ByVal dblTime As Double, ByVal dblValue As Double, _
                                                ByRef oInterpolatedRange As clsDriveTestRange, _
                                                ByRef oOutOfToleranceDir As clsDriveTestRangeCollection.enOutOfToleranceDir) As Boolean
            Return RangeCollection.isOptRangeLimitExceeded(oDir, dblTime, dblValue, oInterpolatedRange, oOutOfToleranceDir)
        End Function

        Public Function isOptRangeLimitExceeded(ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, _
                                                ByVal dblTime As Double, ByVal dblValue As Double, _
                                                ByRef oOutOfToleranceDir As clsDriveTestRangeCollection.enOutOfToleranceDir) As Boolean
            Return RangeCollection.isOptRangeLimitExceeded(oDir, dblTime, dblValue, oOutOfToleranceDir)
        End Function

#End Region

        ''' <summary>
        ''' Replaces rather than empties the collection, so a collection obtained earlier from
        ''' RangeCollection keeps its ranges.
        ''' </summary>
        Public Sub clearRanges()
            oRangeCollection = New clsDriveTestRangeCollection
        End Sub

        ''' <summary>
        ''' Copies ID, both keys and the name into a new base-class object with no ranges; subclass
        ''' data such as the parameter, plot list and statistics are not part of the copy.
        ''' </summary>
        Public Function cloneToCleanMeasurementParameter() As clsDriveTestMeasurementBaseV2
            Dim oNewMeasurementParameter As New clsDriveTestMeasurementBaseV2
            oNewMeasurementParameter.ID = Me.ID
            oNewMeasurementParameter.FK_FirmwareID = Me.FK_FirmwareID
            oNewMeasurementParameter.FK_DriveTestParameterID = Me.FK_DriveTestParameterID
            oNewMeasurementParameter.DriveTestParameterName = Me.DriveTestParameterName
            oNewMeasurementParameter.clearRanges()
            Return oNewMeasurementParameter
        End Function

        ''' <summary>
        ''' ID is copied before the ranges are built so each new range carries this measurement's
        ''' ID. Each V1 min/max pair becomes one range with direction NONE, but only if at least one
        ''' bound is nonzero: Min 0 and Max 5 creates a range, Min 0 and Max 0 creates none.
        ''' </summary>
        Public Sub setRangeValues(ByVal oDTM As clsDriveTestMeasurementBaseV1)
            Me.ID = oDTM.ID
            Me.FK_FirmwareID = oDTM.FK_FirmwareID
            Me.FK_DriveTestParameterID = oDTM.FK_DriveTestParameterID
            Me.DriveTestParameterName = oDTM.DriveTestParameterName
            ' Clearing first keeps earlier ranges from being mixed with the converted ones.
            Me.clearRanges()
            If Not (oDTM.MinOptimalRange = 0.0) Or Not (oDTM.MaxOptimalRange = 0.0) Then
                Me.RangeCollection.Add(New clsDriveTestRange(Me.ID, oDTM.FK_DriveTestParameterID, _
                                                             clsDriveTestRange.enRangeType.OPTIMALRANGE, _
                                                             clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE, _
                                                             oDTM.MinOptimalRange, oDTM.MaxOptimalRange))
            End If
            If Not (oDTM.MinAverageRange = 0.0) Or Not (oDTM.MaxAverageRange = 0.0) Then
                Me.RangeCollection.Add(New clsDriveTestRange(Me.ID, oDTM.FK_DriveTestParameterID, _
                                                             clsDriveTestRange.enRangeType.AVERAGE, _
                                                             clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE, _
                                                             oDTM.MinAverageRange, oDTM.MaxAverageRange))
            End If
            If Not (oDTM.MinStdDevRange = 0.0) Or Not (oDTM.MaxStdDevRange = 0.0) Then
                Me.RangeCollection.Add(New clsDriveTestRange(Me.ID, oDTM.FK_DriveTestParameterID, _
                                                             clsDriveTestRange.enRangeType.STDDEV, _
                                                             clsDriveTestMeasurement.enAutoMoveCurrentDirection.NONE, _
                                                             oDTM.MinStdDevRange, oDTM.MaxStdDevRange))
            End If
        End Sub

        ''' <summary>
        ''' Takes the source's RangeCollection by assignment instead of building ranges, unlike the
        ''' V1 overload.
        ''' </summary>
        Public Sub setRangeValues(ByVal oDTM As clsDriveTestMeasurementBaseV2)
            Me.ID = oDTM.ID
            Me.FK_FirmwareID = oDTM.FK_FirmwareID
            Me.FK_DriveTestParameterID = oDTM.FK_DriveTestParameterID
            Me.DriveTestParameterName = oDTM.DriveTestParameterName
            Me.RangeCollection = oDTM.RangeCollection
        End Sub

        Public Property RangeCollection() As clsDriveTestRangeCollection
            Get
                Return oRangeCollection
            End Get
            Set(ByVal value As clsDriveTestRangeCollection)
                oRangeCollection = value
            End Set
        End Property


        ''' <summary>
        ''' Marks measurements that have ranges with a trailing asterisk, e.g. Torque becomes
        ''' Torque*.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.DriveTestParameterName & IIf(RangeCollection.hasAnyRangeDefined, "*", "")
        End Function

    End Class

End Namespace
