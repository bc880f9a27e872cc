' Holds one control box information value recorded with a diagnosis: its raw bytes, the CBInfoID
' key, a name and the parsed text, each mapped by attributes to a column of the
' DiagnosisCBInfoData table. transferCBID2DiagnosisCBID builds a new record from an IIDElement.
' transferDiagnosisCBIDInfo2CBIDInfo goes the other way: it finds the matching element in a
' clsCBIDDataAbstract by CBInfoID and hands it the stored bytes. parseRawData chains onto that
' reverse transfer and copies the element's FormattedValue back into ParsedData. ParsedData and
' FormattedValue read and write the same field, so the two always agree.
Option Explicit On
Imports Garrovik.Tools.Utilities
Imports Garrovik.CBCommunication.Tools
Imports System.Xml.Serialization
Imports System.Drawing

Imports System.Windows.Forms
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.CBCommunicationDataElement

Namespace ObjectData
    ''' <summary>
    ''' Describes the value of one control box information
    ''' </summary>
    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.DiagnosisCBInfoData)> _
    Partial Public Class clsDiagnosisCBInfoData : Inherits clsControlboxDataElement : Implements ISerializationInterface

        ''' <summary>
        ''' The attribute on this shared field declares the foreign key from FK_D_DiagnosisDataID to
        ''' the ID column of the DiagnosisData table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_D_DiagnosisDataID", enTableNames.DiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oDiagnosisDataFileID As Object

#Region "Properties"
        ''' <summary>Gets/Sets the database key for the diagnosis data</summary>
        <clsFieldDescriptor("ID", GetType(Int32), -1, True, enTableNames.DiagnosisCBInfoData, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property

        ''' <summary>Gets/Sets the database key for the diagnosis data</summary>
        <clsFieldDescriptor("FK_D_DiagnosisDataID", GetType(Int32), -1, True, enTableNames.DiagnosisCBInfoData, True)> _
        Public Property FK_DiagnosisDataID() As Integer
            Get
                Return intFK_D_DiagnosisDataID
            End Get
            Set(ByVal value As Integer)
                intFK_D_DiagnosisDataID = value
            End Set
        End Property
        ''' <summary>
        ''' Gets/Sets the CBInfoID
        ''' </summary>
        <clsFieldDescriptor("CBInfoID", GetType(Int32), CInt(0), False, enTableNames.DiagnosisCBInfoData, False)> _
         Public Property CBInfoID() As Integer
            Get
                ' transferDiagnosisCBIDInfo2CBIDInfo and parseRawData use this value as the lookup
                ' key; it stays -1 until it is assigned.
                Return intCBInfoID
            End Get
            Set(ByVal value As Integer)
                intCBInfoID = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the name
        ''' </summary>
        <clsFieldDescriptor("ParsedName", GetType(String), "", False, enTableNames.DiagnosisCBInfoData, False)> _
          Public Property Name() As String
            Get
                ' The Name property is stored in the ParsedName column.
                Return strParsedName
            End Get
            Set(ByVal value As String)
                strParsedName = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the system diagnosis raw data
        ''' </summary>
        <clsFieldDescriptor("RawData", GetType(Byte()), Nothing, False, enTableNames.DiagnosisCBInfoData, False)> _
         Public Property RawData() As Byte()
            Get
                ' NonParsedValue enumerates this array, so it must be set before that property is
                ' read.
                Return btarRawData
            End Get
            Set(ByVal value As Byte())
                btarRawData = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/sets the parsed data
        ''' </summary>
        <clsFieldDescriptor("ParsedData", GetType(String), "", False, enTableNames.DiagnosisCBInfoData, False)> _
            Public Property ParsedData() As String
            Get
                ' ParsedData and FormattedValue share strParsedData, but only ParsedData carries a
                ' column descriptor, so only it is mapped to the table.
                Return strParsedData
            End Get
            Set(ByVal value As String)
                strParsedData = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the value as string data
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FormattedValue() As String
            Get
                Return strParsedData
            End Get
            Set(ByVal value As String)
                strParsedData = value
            End Set
        End Property

        ''' <summary>
        ''' Gets the real int value
        ''' </summary>
        Public Overrides ReadOnly Property NonParsedValue() As String
            Get
                Dim blnFirstElement As Boolean = True
                ' The text is rebuilt from empty on each read, so repeated reads do not keep
                ' appending to the previous result.
                sNonParsedValues = ""

                For Each b As Byte In RawData
                    ' Bytes are written in decimal, separated by single spaces, with none before
                    ' the first; for example {1, 0, 255} gives "1 0 255", and an empty array gives
                    ' "".
                    sNonParsedValues += IIf(blnFirstElement, "", " ") & b.ToString
                    blnFirstElement = False
                Next

                Return sNonParsedValues
            End Get
        End Property
#End Region

#Region "Functions"

        Public Function transferDiagnosisCBIDInfo2CBIDInfo(ByVal oControlboxIDData As clsCBIDDataAbstract) As IIDElement
            ' Looks up the control box ID element whose key equals this record's CBInfoID.
            Dim oCBIDElement As IIDElement = oControlboxIDData.getControlboxIDDataElement(Me.CBInfoID)

            ' If no element matches, nothing is changed and Nothing is returned, which
            ' parseRawData checks for.
            If Not oCBIDElement Is Nothing Then
                ' The stored bytes are handed to the looked-up element, and parseRawData then
                ' reads that element's FormattedValue.
                oCBIDElement.RawData = Me.RawData
            End If

            Return oCBIDElement
        End Function

        Public Shared Function transferCBID2DiagnosisCBID(ByVal oCBIDInfoElement As IIDElement, ByVal intFK_DiagnosisDataID As Integer) As clsDiagnosisCBInfoData
            Dim oDCBI As clsDiagnosisCBInfoData = New clsDiagnosisCBInfoData
            ' A new record gets ID -1, the same value as the field default and the column
            ' descriptor default.
            oDCBI.ID = -1
            oDCBI.FK_DiagnosisDataID = intFK_DiagnosisDataID
            oDCBI.RawData = oCBIDInfoElement.RawData
            ' CBID from the source element becomes CBInfoID. This is the key the reverse
            ' transfer uses for its lookup.
            oDCBI.CBInfoID = oCBIDInfoElement.CBID
            oDCBI.Name = oCBIDInfoElement.Name
            ' The element's formatted text is stored as ParsedData, which is also what
            ' FormattedValue returns on this record.
            oDCBI.ParsedData = oCBIDInfoElement.FormattedValue
            Return oDCBI
        End Function
        ''' <summary>
        ''' Returns this setup as XML
        ''' </summary>
        ''' <returns></returns>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' The XML text comes from the shared helper, applied to this whole object.
            Return clsXmlHelper.getXmlStringFromObject(Me)
        End Function

#End Region

#Region "Private"

        ''' <summary>
        ''' Both keys start at -1, which is also the default declared in their column descriptors.
        ''' </summary>
        Private intID As Integer = -1
        Private intFK_D_DiagnosisDataID As Integer = -1
        Private strRawData As String = ""
        Private strParsedName As String = ""
        Private strParsedData As String = ""
        Private intCBInfoID As Integer = -1

        Public Overrides Function Clone() As Object
            ' MemberwiseClone makes a shallow copy, so reference fields such as the raw byte array
            ' are the same object in the clone and in the original.
            Return MemberwiseClone()
        End Function

#End Region

        ''' <summary>Decodes the stored bytes with the ID data parser and keeps the text in ParsedData.</summary>
        Public Sub parseRawData(ByVal oControlboxIDData As clsCBIDDataAbstract)
            ' Does nothing when no element matches CBInfoID, leaving ParsedData as it was.
            Dim oElement As IIDElement = transferDiagnosisCBIDInfo2CBIDInfo(oControlboxIDData)
            If oElement IsNot Nothing Then ParsedData = oElement.FormattedValue
        End Sub

    End Class
End Namespace
