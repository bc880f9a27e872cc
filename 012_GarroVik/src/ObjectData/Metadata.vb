' Three serializable data classes whose descriptor attributes map them onto database tables: a
' metadata element, a metadata template and a firmware-to-parameter mapping. The element's Value
' setter always stores the original text. When SizeReductionLevel is not None, it also computes a
' shortened copy from the metadata type and the minimum or maximum size, and the Value getter
' returns that copy instead of the original. Reduction runs only when Value or SizeReductionLevel
' is set, so the type and sizes must be set first for the shortened copy to reflect them.
' updateMetadataElement fills values from system, session or parameter-set data, and
' getByteArrayFromMetadataArrayList packs a list of elements into one UTF-8 byte array. ChangeLog
' tracks each element's persistence state and is reset to NotChanged through setPrimaryKey.
Imports Garrovik.Logging
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools.Logging
Imports Garrovik.Tools.Utilities

Namespace ObjectData

''' <summary>
''' One typed metadata entry in the Metadata table. It holds a full value and a shortened value,
''' tracks its persistence state in ChangeLog, and sorts by Order.
''' </summary>
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.Metadata)> _
Public Class clsMetadataElement
    Implements ISerializationInterface
    Implements IChangeLogInterface
    Implements ICloneable
    Implements IComparable(Of clsMetadataElement)

    ''' <summary>
    ''' Defines the maximum length of a user comment
    ''' </summary>
    Public Const C_COMMENT_LENGTH As Integer = 50

    ''' <summary>
    ''' Defines the Seperator for Metadata-Byte Array
    ''' </summary>
    Public Const C_METADATA_SEPERATOR As Char = Chr(29)

    ''' <summary>
    ''' Defines the Seperator for Type and Value of a Metadata element in the Metadata-String (Type:Value)
    ''' </summary>
    Public Const C_METADATA_ID_SEPERATOR As Char = ":"c

    ''' <summary>
    ''' Index (in String-Array which comes from Metadata-String splitted by C_METATDATA_ID_SEPERATOR) where the Metadata is stored    
    ''' </summary>
    Public Const C_METADATA_ID As Integer = 0

    ''' <summary>
    ''' Index (in String-Array which comes from Metadata-String splitted by C_METATDATA_ID_SEPERATOR) where the Metadata-Value is stored  
    ''' </summary>
    Public Const C_METADATA_VALUE As Integer = 1

    ''' <summary>
    ''' Backing field for ID; setPrimaryKey writes it directly, bypassing the ID setter's NewEntry
    ''' rule.
    ''' </summary>
    Private intID As Integer

    Private strName As String
    ''' <summary>
    ''' Holds no data; its attribute describes the foreign-key relation of the parameter set
    ''' collection column to its target table.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParametersetcollectionID", enTableNames.FWParameterSetCollection, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFKParametersetcollection As Object

    ''' <summary>
    ''' Like the field above, this exists only for its attribute, which describes the parameter set
    ''' foreign key.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_F_ParametersetID", enTableNames.FWParameterSet, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_ParametersetID As Object


    ''' <summary>
    ''' Shortened copy returned by Value when a reduction level is active; it may be Nothing and is
    ''' read through ReducedValue, which maps Nothing to "".
    ''' </summary>
    Private strReducedValue As String
    ''' <summary>
    ''' Unshortened value as last assigned; read through OrigValue so string operations never see
    ''' Nothing.
    ''' </summary>
    Private strOrigValue As String

    Private intOrder As Integer

    ''' <summary>
    ''' Integer and enum forms of the type are kept equal by the MetadataType and MetadataTypeEn
    ''' setters.
    ''' </summary>
    Private intMetadataType As Integer

    Private oMetadataType As enMetadataType


    ''' <summary>
    ''' New instances start as NotChanged until ID is set to -1 or ChangeLog is assigned.
    ''' </summary>
    Private oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

    ''' <summary>
    ''' Character budgets used by getDataSize for the Minimum and Maximum levels; changing them does
    ''' not recompute the reduced value.
    ''' </summary>
    Private intMinReductionSize As Integer
    Private intMaxReductionSize As Integer

    ''' <summary>
    ''' Starts at None, so Value returns the original until a level is chosen.
    ''' </summary>
    Private oSizeReduction As enMetadataSizeReduction = enMetadataSizeReduction.None

    ''' <summary>
    ''' Both foreign keys start at -1 until assigned.
    ''' </summary>
    Private intFK_F_ParametersetID As Integer = -1
    Private intFK_F_ParametersetcollectionID As Integer = -1

    ''' <summary>
    ''' Creates a Metadata Byte Array from a given list of Metadata elements
    ''' </summary>
    Public Shared Function getByteArrayFromMetadataArrayList(ByVal lstMetadata As List(Of clsMetadataElement)) As Byte()
        ' Accumulates "type:value" pairs, each followed by C_METADATA_SEPERATOR, including after
        ' the last pair.
        Dim strMeta As String = String.Empty
        ' A Nothing list yields Nothing, while an empty list yields a zero-length array.
        If lstMetadata Is Nothing Then
            Return Nothing
        End If

        For Each oMetaElement As clsMetadataElement In lstMetadata
            ' Elements without a value are skipped, except COMMENT elements, which HasValue always
            ' reports as present and which are written even when empty.
            If oMetaElement.HasValue Then
                ' MetadataType is the integer type, and Value is the reduced text if a level is
                ' set; for example, type 3 with value "abc" appends "3:abc" and then Chr(29).
                strMeta &= oMetaElement.MetadataType.ToString & C_METADATA_ID_SEPERATOR & oMetaElement.Value
                strMeta &= C_METADATA_SEPERATOR
            End If
        Next
        ' The combined string is encoded as UTF-8.
        Return System.Text.Encoding.UTF8.GetBytes(strMeta)
    End Function

    ''' <summary>
    ''' Primary key property; assigning -1 marks the element as a new database entry.
    ''' </summary>
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.Metadata, True)> _
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
            ' Only -1 changes ChangeLog here; other IDs leave the state as it is.
            If value = -1 Then
                Me.ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
            End If
        End Set
    End Property

    <clsFieldDescriptor("MD_Name", GetType(String), "", False, enTableNames.Metadata)> _
    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    <clsFieldDescriptor("MD_Value", GetType(String), "", False, enTableNames.Metadata)> _
    Public Property Value() As String
        Get
            ' None returns the original text, and every other level returns the shortened copy;
            ' both paths return "" rather than Nothing.
            Select Case Me.SizeReductionLevel
                Case enMetadataSizeReduction.None
                    Return OrigValue
                Case Else
                    Return ReducedValue
            End Select
        End Get
        Set(ByVal value As String)
            'set orig value . . . 
            strOrigValue = value

            'calc reduced value only if needed . . . 
            Select Case Me.SizeReductionLevel
                ' Without reduction, the shortened copy mirrors the raw assignment, which may be
                ' Nothing.
                Case enMetadataSizeReduction.None
                    strReducedValue = value
                Case Else
                    ' With reduction, the copy is recomputed from the new original using the
                    ' current type and size budget.
                    Me.reduceMetadata()
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Maps an unset original to "" so Length, Replace and Substring in reduceMetadata cannot fail
    ''' on Nothing.
    ''' </summary>
    Private ReadOnly Property OrigValue() As String
        Get
            If strOrigValue Is Nothing Then
                Return ""
            Else
                Return strOrigValue
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same Nothing-to-"" mapping for the shortened copy.
    ''' </summary>
    Private ReadOnly Property ReducedValue() As String
        Get
            If strReducedValue Is Nothing Then
                Return ""
            Else
                Return strReducedValue
            End If
        End Get
    End Property
    ''' <summary>
    ''' Return wether Metadata has a value or not
    ''' </summary>
    Public ReadOnly Property HasValue() As Boolean
        Get
            ' Or evaluates both sides, and a COMMENT counts as having a value even when its text
            ' is "".
            Return Value <> "" Or Me.oMetadataType = enMetadataType.COMMENT
        End Get
    End Property

    <clsFieldDescriptor("MD_Order", GetType(Integer), -1, False, enTableNames.Metadata)> _
    Public Property Order() As Integer
        Get
            Return intOrder
        End Get
        Set(ByVal value As Integer)
            intOrder = value
        End Set
    End Property


    ''' <summary>
    ''' Integer form of the type as stored in the table; the setter mirrors it into MetadataTypeEn.
    ''' </summary>
    <clsFieldDescriptor("FK_MetadataTypeID", GetType(Integer), -1, False, enTableNames.Metadata, True)> _
     Public Property MetadataType() As Integer
        Get
            Return intMetadataType
        End Get
        Set(ByVal value As Integer)
            intMetadataType = value
            ' The comparison stops the two setters from calling each other endlessly: by the time
            ' MetadataTypeEn calls back, intMetadataType already equals the value, so the callback
            ' returns. For example, setting 5 updates the integer, then the enum, then stops.
            If Not Me.MetadataTypeEn = value Then
                Me.MetadataTypeEn = CType(value, enMetadataType)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Enum form of the type, which reduceMetadata and updateMetadataElement switch on.
    ''' </summary>
    Public Property MetadataTypeEn() As enMetadataType
        Get
            Return oMetadataType
        End Get
        Set(ByVal value As enMetadataType)
            'set enum value . . . 
            Me.oMetadataType = value

            'keep integer value in sync ... 
            If Not (Me.MetadataType = value) Then
                ' Runs only when the integer differs, for the same loop-stopping reason as in the
                ' MetadataType setter.
                Me.MetadataType = CType(value, Integer)
            End If
        End Set
    End Property


    <clsFieldDescriptor("FK_F_ParametersetID", GetType(Integer), -1, True, enTableNames.Metadata, True)> _
    Public Property FK_F_ParametersetID() As Integer
        Get
            Return intFK_F_ParametersetID
        End Get
        Set(ByVal value As Integer)
            intFK_F_ParametersetID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_F_ParametersetcollectionID", GetType(Integer), -1, True, enTableNames.Metadata, True)> _
    Public Property FK_F_ParametersetcollectionID() As Integer
        Get
            Return intFK_F_ParametersetcollectionID
        End Get
        Set(ByVal value As Integer)
            intFK_F_ParametersetcollectionID = value
        End Set
    End Property

    ''' <summary>
    ''' Selecting a level eagerly recomputes the shortened copy; reading it costs nothing.
    ''' </summary>
    Public Property SizeReductionLevel() As enMetadataSizeReduction
        Get
            Return Me.oSizeReduction
        End Get
        Set(ByVal value As enMetadataSizeReduction)
            ' Assigning the current level does nothing, so size changes are not picked up by
            ' re-setting the same level.
            If Not value = oSizeReduction Then
                Me.oSizeReduction = value

                Select Case value
                    Case enMetadataSizeReduction.None
                        ' Returning to None makes the copy equal the original, with Nothing mapped
                        ' to "".
                        Me.strReducedValue = Me.OrigValue
                    Case Else
                        ' Any other level recomputes the copy from the original.
                        Me.reduceMetadata()
                End Select

            End If
        End Set
    End Property

    ''' <summary>
    ''' Reduces Metadata value, if necessary (based on maximum allowed length)
    ''' </summary>
    Private Sub reduceMetadata()
        Dim maxLength As Integer

        'Anzahl der maximal verfügbaren Zeichen eruieren
        maxLength = Me.getDataSize()

        ' A zero budget (the size fields' initial value) or a negative budget blanks the shortened
        ' copy entirely.
        If (maxLength <= 0) Then
            Me.strReducedValue = ""
            Exit Sub
        End If

        'Wenn die Originallänge des Metadatums größer als die verfügbare Länge ist, 
        'muss die Stringlänge gekürzt werden (und der Ersatz-String gesetzt werden)
        If Me.OrigValue.Length > maxLength Then
            'Typ der Metadaten prüfen

            Try
                ' Each type has its own shortening rule. Any exception raised in these branches,
                ' including Substring running past the end, is caught below and leaves the copy
                ' equal to the full original.
                Select Case Me.MetadataTypeEn
                    ' Names are shortened by the shared ellipsis helper with ratio 0.6 and ".." as
                    ' the filler.
                    Case enMetadataType.ORIGINATOR
                        'Namen kürzen
                        Me.strReducedValue = clsTools.shortenToElipsisString(Me.OrigValue, maxLength, 0.6, "..")
                    ' Dates lose their dots, so "dd.MM.yyyy" becomes "ddMMyyyy"; if nothing was
                    ' removed, the system date separator is stripped instead.
                    Case enMetadataType.CREATIONDATE
                        strReducedValue = OrigValue.Replace(".", "")
                        ' Equal lengths mean no dot was present.
                        If strReducedValue.Length = OrigValue.Length Then
                            'kein Punkt enthalten, eventuell anderes Datumstrennzeichen
                            strReducedValue = OrigValue.Replace(clsSysInfo.getDateSeparator(), "")
                        End If

                    ' User names use the same ellipsis shortening as originators.
                    Case enMetadataType.USER
                        'Username kürzen
                        Me.strReducedValue = clsTools.shortenToElipsisString(Me.OrigValue, maxLength, 0.6, "..")
                    ' Timestamps are compacted by dropping separators; the time part is kept only
                    ' if the budget exceeds 8 characters.
                    Case enMetadataType.DATETIMEOFCHANGE
                        ' With 8 or fewer characters available, only the date part is kept.
                        If maxLength <= 8 Then
                            'Nur das Datum arbeiten
                            If OrigValue.IndexOf(" ") > 0 Then
                                'Mit Leerzeichen getrennt - Datum von Zeit trennen
                                strReducedValue = OrigValue.Substring(0, OrigValue.IndexOf(" "))
                            Else
                                ' Without a space, the first 10 characters are taken as the date;
                                ' a shorter original throws, and the catch falls back to the full
                                ' original.
                                strReducedValue = OrigValue.Substring(0, 10)
                            End If

                            ' Remembers the date part so the next step can tell whether removing
                            ' dots changed anything.
                            Dim vorher As String = Me.ReducedValue

                            'Zeitanteil entfernen und Datumstrennzeichen entfernen
                            strReducedValue = ReducedValue.Replace(".", "")
                            ' If no dot was removed, the system date separator is stripped
                            ' instead.
                            If strReducedValue.Length = vorher.Length Then
                                'kein Punkt enthalten, eventuell anderes Datumstrennzeichen
                                strReducedValue = ReducedValue.Replace(clsSysInfo.getDateSeparator(), "")
                            End If
                        Else
                            ' With more room, date and time separators are both removed, so
                            ' "dd.MM.yyyy HH:mm:ss" becomes "ddMMyyyy HHmmss".
                            strReducedValue = OrigValue.Replace(".", "")
                            If strReducedValue.Length = OrigValue.Length Then
                                'kein Punkt enthalten, eventuell anderes Datumstrennzeichen
                                strReducedValue = OrigValue.Replace(clsSysInfo.getDateSeparator(), "")
                            End If
                            ' Snapshot used to detect whether any colon was removed.
                            Dim vorherZeit As String = Me.ReducedValue
                            strReducedValue = ReducedValue.Replace(":", "")
                            ' If no colon was present, the system time separator is stripped
                            ' instead.
                            If strReducedValue.Length = vorherZeit.Length Then
                                'kein Doppelpunkt enthalten, eventuell anderes Zeittrennzeichen
                                strReducedValue = ReducedValue.Replace(clsSysInfo.getTimeSeparator(), "")
                            End If
                        End If
                    ' Build numbers are kept whole whatever the budget.
                    Case enMetadataType.BUILDNR
                        strReducedValue = Me.OrigValue
                    ' Application versions are kept whole as well.
                    Case enMetadataType.PCVERSION
                        strReducedValue = Me.OrigValue
                    ' File names first lose a trailing ".lpf", and are shortened with ratio 0.75
                    ' only if still too long.
                    Case enMetadataType.PARAMFILE
                        If OrigValue.EndsWith(".lpf") Then
                            ' Removes the three extension letters plus the dot, so "setup.lpf"
                            ' becomes "setup".
                            strReducedValue = OrigValue.Substring(0, OrigValue.Length - "lpf".Length - 1)
                        Else
                            strReducedValue = OrigValue
                        End If
                        If Me.strReducedValue.Length > maxLength Then
                            'Restlichen Teil kürzen
                            Me.strReducedValue = clsTools.shortenToElipsisString(Me.ReducedValue, maxLength, 0.75, "..")
                        End If
                    ' These remaining types are cut hard to the budget; the enclosing check
                    ' guarantees the original is longer, so Substring stays in range.
                    Case enMetadataType.INTERNAL
                        strReducedValue = Me.OrigValue.Substring(0, maxLength)
                    Case enMetadataType.COMMENT
                        strReducedValue = Me.OrigValue.Substring(0, maxLength)
                    Case enMetadataType.NOTSPECIFIED
                        strReducedValue = Me.OrigValue.Substring(0, maxLength)
                    Case Else
                        strReducedValue = Me.OrigValue.Substring(0, maxLength)
                End Select
            Catch ex1 As ArgumentOutOfRangeException
                'Nicht verkürzbar, die Eigenschaft Value muss das zurückgeben . . . 
                Me.strReducedValue = Me.OrigValue
            Catch ex As Exception
                'Nicht verkürzbar, die Eigenschaft Value muss das zurückgeben . . . 
                Me.strReducedValue = Me.OrigValue
            End Try
        Else
            ' The original fits the budget and is used unchanged.
            Me.strReducedValue = Me.OrigValue
        End If
    End Sub

    ''' <summary>
    ''' Returns the data length of metadata depending on the size reduction level
    ''' </summary>
    Private Function getDataSize() As Integer
        ' Returns the character budget for the current level; None uses the original's own length,
        ' so nothing is shortened.
        Select Case Me.SizeReductionLevel
            Case enMetadataSizeReduction.None
                '"Länge" bis zum vorangestellten Zeichen = Länge des Feldes in Bytes
                Return Me.OrigValue.Length
            Case enMetadataSizeReduction.Minimum
                Return Me.MinimumReductionSize
            Case enMetadataSizeReduction.Maximum
                Return Me.MaximumReductionSize
        End Select

        ' Levels not listed above also fall back to the original's length.
        Return Me.OrigValue.Length
    End Function

    ''' <summary>
    ''' Budget for the Minimum level; set it before choosing the level or assigning Value.
    ''' </summary>
    <clsFieldDescriptor("MD_MinReductionSize", GetType(Integer), -1, False, enTableNames.Metadata)> _
    Public Property MinimumReductionSize() As Integer
        Get
            Return intMinReductionSize
        End Get
        Set(ByVal value As Integer)
            intMinReductionSize = value
        End Set
    End Property

    ''' <summary>
    ''' Budget for the Maximum level; the same ordering applies.
    ''' </summary>
    <clsFieldDescriptor("MD_MaxReductionSize", GetType(Integer), -1, False, enTableNames.Metadata)> _
    Public Property MaximumReductionSize() As Integer
        Get
            Return intMaxReductionSize
        End Get
        Set(ByVal value As Integer)
            intMaxReductionSize = value
        End Set
    End Property


    ''' <summary>
    ''' Refreshes the value, either from strNewValue or, when that is empty, from a source chosen by
    ''' the type, and then marks the element changed.
    ''' </summary>
    Public Sub updateMetadataElement(ByVal oSessionData As ISessionData, Optional ByVal strNewValue As String = "", Optional ByVal oPSC As clsParameterSetCollection = Nothing)
        ' A non-empty explicit value always wins, and an empty string means "compute from the
        ' type".
        If Not strNewValue = "" Then
            Me.Value = strNewValue
        Else
            'no new value is given, try to update request value depending on the type .. .  

            Select Case Me.MetadataTypeEn
                ' These types keep their current value because there is nothing to compute for
                ' them.
                Case enMetadataType.NOTSPECIFIED, enMetadataType.COMMENT, enMetadataType.INTERNAL
                    'do nothing, either there is no value or it cannot be updated with a computable value

                Case enMetadataType.ORIGINATOR
                    ' Originator and user are both filled from the current user identity.
                    Me.Value = clsSysInfo.getUserIdentity()
                Case enMetadataType.CREATIONDATE
                    ' Today's short date is converted through clsConvert; if that conversion
                    ' throws, the local-culture short date string is stored instead.
                    Try
                        Dim oTimeNow As DateTime = Now
                        Me.Value = clsConvert.convertLocalDateToGermanCulture(oTimeNow.ToShortDateString)
                    Catch ex As Exception
                        Dim oTimeNow As DateTime = Now
                        Me.Value = oTimeNow.ToShortDateString
                    End Try
                Case enMetadataType.USER
                    Me.Value = clsSysInfo.getUserIdentity()
                Case enMetadataType.DATETIMEOFCHANGE
                    ' Same pattern for the full current date and time, with the local ToString
                    ' form as the fallback.
                    Try
                        Dim oTimeNow As DateTime = Now
                        Me.Value = clsConvert.convertLocalDateTimeToGermanCulture(oTimeNow.ToString, False, True)
                    Catch ex As Exception
                        Dim oTimeNow As DateTime = Now
                        Me.Value = oTimeNow.ToString
                    End Try
                Case enMetadataType.BUILDNR
                    Try
                        ' The build number is filled from the session firmware only when the
                        ' element is still empty; Value is never Nothing, so the empty check
                        ' decides. Failures are logged and the value is left as it was.
                        If Me.Value Is Nothing Or Me.Value = "" Then
                            Me.Value = CStr(oSessionData.getFirmware().ActualBuildNr)
                        End If
                    Catch ex As Exception
                        clsHandledExceptionReport.logLog(Of clsLog)(ex, enLogType.Error, enLogStatus.Handled)
                    End Try
                ' Stores the running application's version string.
                Case enMetadataType.PCVERSION
                    Me.Value = clsSysInfo.getAppVersionString()
                Case enMetadataType.PARAMFILE
                    'get either pscFilepath or Null (N/A)
                    Dim strFilepath As String = ""
                    If oPSC Is Nothing Then
                        oPSC = oSessionData.getFirmware().ActiveParameterSetCollection
                    End If
                    If Not oPSC Is Nothing Then
                        strFilepath = oPSC.Filepath.ToString
                    End If
                    If Not strFilepath = "" Then
                        'get filname from filepath
                        Try
                            ' FileInfo.Name yields the last path segment; FileInfo throws on
                            ' malformed paths, in which case the text after the last backslash is
                            ' used.
                            Dim oInfo As New IO.FileInfo(strFilepath)
                            Me.Value = oInfo.Name
                        Catch ex As Exception
                            Dim arrStr() As String = strFilepath.Split("\"c)
                            If arrStr.Length >= 1 Then
                                Me.Value = arrStr(arrStr.Length - 1)
                            Else
                                Me.Value = strFilepath
                            End If
                        End Try
                    Else
                        Me.Value = "N/A"
                    End If
            End Select

        End If

        ' Set even when the type computed nothing, such as COMMENT. A NewEntry element stays
        ' NewEntry because of the ChangeLog setter rule.
        Me.ChangeLog = IChangeLogInterface.enChangeLog.ChangedValue
    End Sub


    ''' <summary>
    ''' Serializes through the shared XML helper; this class passes True as the fifth argument,
    ''' whereas the template and mapping classes pass False.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, True, True)
    End Function

    ''' <summary>
    ''' Called once the database assigns a key; it stores the key and clears the dirty state in one
    ''' step.
    ''' </summary>
    Public Sub setPrimaryKey(ByVal intNewID As Integer) Implements IChangeLogInterface.setPrimaryKey
        Me.intID = intNewID
        Me.ChangeLog = IChangeLogInterface.enChangeLog.NotChanged
    End Sub

    ''' <summary>
    ''' Persistence state consulted when saving.
    ''' </summary>
    Public Property ChangeLog() As IChangeLogInterface.enChangeLog
        Get
            Return Me.oChangeLog
        End Get
        Set(ByVal value As IChangeLogInterface.enChangeLog)
            'Beim Setzen von Changelog = Dirty kann der Changelog von 1 auf keine Dirty-Events zurückgesetzt werden, 
            'nur direkt über das Datenbackend via "change2NotChanged" 
            Select Case True
                ' ChangedValue on a NewEntry element is ignored, so it is still treated as new.
                ' Every other assignment, including NotChanged, overwrites the state.
                Case value = IChangeLogInterface.enChangeLog.ChangedValue And Me.ChangeLog = IChangeLogInterface.enChangeLog.NewEntry
                    'changed value after update still leaves entry dirty . . . 

                Case Else
                    Me.oChangeLog = value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Shows the shortened value and the integer type, not the original text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("MetadataElement: {0} {1} Value/Type: {2}/{3} Order: {4}", Me.intID, Me.strName, Me.ReducedValue, Me.intMetadataType, Me.intOrder)
    End Function

    ''' <summary>
    ''' MemberwiseClone copies every instance field; since all of them are integers, enums or
    ''' immutable strings, the copy shares no mutable state.
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return MemberwiseClone()
    End Function

    ''' <summary>
    ''' Deep copy by a BinaryFormatter round trip through memory, which relies on the Serializable
    ''' attribute. 50000 is only the stream's starting capacity, and the stream grows as needed.
    ''' </summary>
    Public Function CloneDeep() As Object
        Dim stream As New System.IO.MemoryStream(50000)

        Dim ser As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        ser.Serialize(stream, Me)
        stream.Seek(0, IO.SeekOrigin.Begin)
        Dim oCloned As Object = ser.Deserialize(stream)

        stream.Close()

        Return oCloned
    End Function

    ''' <summary>
    ''' Sorts by Order alone, so elements with equal Order compare as 0 whatever their other fields;
    ''' a Nothing argument throws on the Order access.
    ''' </summary>
    Public Function CompareTo(ByVal other As clsMetadataElement) As Integer Implements IComparable(Of clsMetadataElement).CompareTo
        If Me.Order < other.Order Then
            Return -1
        ElseIf Me.Order > other.Order Then
            Return 1
        End If

        Return 0
    End Function

End Class

''' <summary>
''' Template row in the MetadataTemplate table. It describes a metadata entry's name, order, type,
''' scope, parameter structure and reduction sizes, but carries no value or change tracking.
''' </summary>
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.MetadataTemplate)> _
Public Class clsMetadataTemplate
    Implements ISerializationInterface


    Private intID As Integer

    Private strName As String

    Private intOrder As Integer

    Private intMetadataType As Integer

    Private oMetadataType As enMetadataType


    Private intMetadataScope As Integer

    Private oMetadataScope As enMetadataScope

    Private intFK_ParameterStructureType As Integer

    ''' <summary>
    ''' The enum starts as Unknown, while the integer field starts at 0; the pair only syncs when
    ''' one of its two setters runs.
    ''' </summary>
    Private oParameterStructure As enParameterStructureType = enParameterStructureType.Unknown

    Private intMinReductionSize As Integer
    Private intMaxReductionSize As Integer


    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.MetadataTemplate, True)> _
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptor("MD_Name", GetType(String), "", False, enTableNames.MetadataTemplate)> _
    Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    <clsFieldDescriptor("MD_Order", GetType(Integer), -1, False, enTableNames.MetadataTemplate)> _
     Public Property Order() As Integer
        Get
            Return intOrder
        End Get
        Set(ByVal value As Integer)
            intOrder = value
        End Set
    End Property


    ''' <summary>
    ''' Integer-and-enum pair with the same mutual-sync pattern as the element's type, stopping
    ''' after one callback.
    ''' </summary>
    <clsFieldDescriptor("FK_MetadataTypeID", GetType(Integer), -1, False, enTableNames.MetadataTemplate, True)> _
     Public Property MetadataType() As Integer
        Get
            Return intMetadataType
        End Get
        Set(ByVal value As Integer)
            intMetadataType = value
            If Not Me.MetadataTypeEn = value Then
                Me.MetadataTypeEn = CType(value, enMetadataType)
            End If
        End Set
    End Property
    Public Property MetadataTypeEn() As enMetadataType
        Get
            Return oMetadataType
        End Get
        Set(ByVal value As enMetadataType)
            'set enum value . . . 
            Me.oMetadataType = value

            'keep integer value in sync ... 
            If Not (Me.MetadataType = value) Then
                Me.MetadataType = CType(value, Integer)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Scope uses the same two-setter sync between the integer and the enMetadataScope value.
    ''' </summary>
    <clsFieldDescriptor("FK_F_Metadata_Scope", GetType(Integer), -1, False, enTableNames.MetadataTemplate)> _
    Public Property MetadataScope() As Integer
        Get
            Return intMetadataScope
        End Get
        Set(ByVal value As Integer)
            intMetadataScope = value
            If Not Me.MetadataScopeEn = value Then
                Me.MetadataScopeEn = CType(value, enMetadataScope)
            End If
        End Set
    End Property
    Public Property MetadataScopeEn() As enMetadataScope
        Get
            Return oMetadataScope
        End Get
        Set(ByVal value As enMetadataScope)
            'set enum value . . . 
            Me.oMetadataScope = value

            'keep integer value in sync ... 
            If Not (Me.MetadataScope = value) Then
                Me.MetadataScope = CType(value, Integer)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parameter structure pair syncs the same way; its column default is 0, whereas the other
    ''' integer columns default to -1.
    ''' </summary>
    <clsFieldDescriptor("FK_F_ParameterStructure_Type", GetType(Integer), 0, False, enTableNames.MetadataTemplate)> _
    Public Property ParameterStructure() As Integer
        Get
            Return intFK_ParameterStructureType
        End Get
        Set(ByVal value As Integer)
            intFK_ParameterStructureType = value
            If Not Me.ParameterStructureEn = value Then
                Me.ParameterStructureEn = CType(value, enParameterStructureType)
            End If
        End Set
    End Property
    Public Property ParameterStructureEn() As enParameterStructureType
        Get
            Return oParameterStructure
        End Get
        Set(ByVal value As enParameterStructureType)
            'set enum value . . . 
            Me.oParameterStructure = value

            'keep integer value in sync ... 
            If Not (Me.ParameterStructure = value) Then
                Me.ParameterStructure = CType(value, Integer)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reduction budgets stored with the template under the same column names the element uses.
    ''' </summary>
    <clsFieldDescriptor("MD_MinReductionSize", GetType(Integer), -1, False, enTableNames.MetadataTemplate)> _
    Public Property MinimumReductionSize() As Integer
        Get
            Return intMinReductionSize
        End Get
        Set(ByVal value As Integer)
            intMinReductionSize = value
        End Set
    End Property

    <clsFieldDescriptor("MD_MaxReductionSize", GetType(Integer), -1, False, enTableNames.MetadataTemplate)> _
    Public Property MaximumReductionSize() As Integer
        Get
            Return intMaxReductionSize
        End Get
        Set(ByVal value As Integer)
            intMaxReductionSize = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Metadata-Template: {0} {1} Type: {2} Order: {3}", Me.intID, Me.strName, intMetadataType, Me.intOrder)
    End Function

    ''' <summary>
    ''' XML serialization through the shared helper, with the fifth argument False.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
    End Function

End Class

''' <summary>
''' One row of the ParameterFirmwareMapping table, linking a firmware ID to a parameter definition
''' ID, with an optional firmware object attached in memory.
''' </summary>
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.ParameterFirmwareMapping)> _
Public Class clsParameterFirmwareMapping
    Implements ISerializationInterface

    ''' <summary>
    ''' Exists only for its attribute, which describes the firmware foreign key; the next field does
    ''' the same for the parameter definition.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_FirmwareID As Object
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Parameter_defID", enTableNames.PCParameterExtended, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> Private Shared oFK_Parameter_defID As Object

    Private intFK_FirmwareID As Integer
    Private intFK_Parameter_defID As Integer
    ''' <summary>
    ''' In-memory firmware object with no field descriptor; it is assigned only through
    ''' setFirmwareRevision.
    ''' </summary>
    Private _oFirmwareRevision As clsFirmware

    <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, True, enTableNames.ParameterFirmwareMapping, True)> _
    Public Property FK_FirmwareID() As Integer
        Get
            Return intFK_FirmwareID
        End Get
        Set(ByVal value As Integer)
            intFK_FirmwareID = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the attached firmware; it stays Nothing until setFirmwareRevision is
    ''' called.
    ''' </summary>
    Public ReadOnly Property FirmwareRevision() As clsFirmware
        Get
            Return _oFirmwareRevision
        End Get
    End Property
    ''' <summary>
    ''' Attaches the firmware object without changing FK_FirmwareID; callers keep the two
    ''' consistent.
    ''' </summary>
    Public Sub setFirmwareRevision(ByVal oFirmware As clsFirmware)
        Me._oFirmwareRevision = oFirmware
    End Sub
    <clsFieldDescriptor("FK_Parameter_defID", GetType(Integer), -1, True, enTableNames.ParameterFirmwareMapping, True)> _
    Public Property FK_Parameter_defID() As Integer
        Get
            Return intFK_Parameter_defID
        End Get
        Set(ByVal value As Integer)
            intFK_Parameter_defID = value
        End Set
    End Property

    ''' <summary>
    ''' XML serialization through the shared helper, with the same arguments as the template.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
    End Function

End Class
End Namespace
