' Stores one diagnosis fault entry as a database row and converts it to and from the fault
' elements used by the fault entry parsers. The column mapping comes from the field descriptor
' attributes on the properties. transferFaultEntry2DiagnosisFault builds a new row from a parsed
' element, taking the parent diagnosis record's key from the caller.
' transferDiagnosisFault2FaultEntry does the reverse: it hands the stored bytes, version, entry
' number and length to the clsFaultEntryAbstract factory. parseRawData runs that reverse path to
' refresh ParsedData.
Imports Garrovik.CBCommunicationDataElement
Imports Garrovik.Communication.CBCommunicationDataElement
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging
Imports Garrovik.Logging

Namespace ObjectData
<Serializable>
<clsClassDescriptorAttribut(enTableNames.DiagnosisFaultsData)>
Public Class clsDiagnosisFaultsData
    Inherits clsControlboxDataElement
    Implements ISerializationInterface


    ''' <summary>
    ''' The attribute describes the foreign key from column FK_D_DiagnosisDataID to the
    ''' DiagnosisData table's ID. The field itself is never read or written in this class.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_D_DiagnosisDataID", enTableNames.DiagnosisData, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, NameOf(ID))>
    Private Shared oDiagnosisDataFileID As Object

    ''' <summary>
    ''' -1 matches the descriptor default and the value transferFaultEntry2DiagnosisFault gives new
    ''' rows.
    ''' </summary>
    Private intID As Integer = -1
    Private intFK_D_DiagnosisDataID As Integer = -1
    Private strRawData As String = ""
    Private strParsedName As String = ""
    Private strParsedData As String = ""
    Private intFaultEntryLength As Integer = 0

    Private strDiagVersion As String = "0.0.0"
    Private intFaultEntryNum As Integer = -1
    Private intFaultEntry As Integer

    <clsFieldDescriptor(NameOf(ID), GetType(Integer), -1, True, enTableNames.DiagnosisFaultsData, True)>
    Public Property ID As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_D_DiagnosisDataID", GetType(Integer), -1, True, enTableNames.DiagnosisFaultsData, True)>
    Public Property FK_DiagnosisDataID As Integer
        Get
            Return intFK_D_DiagnosisDataID
        End Get
        Set(value As Integer)
            intFK_D_DiagnosisDataID = value
        End Set
    End Property


    <clsFieldDescriptor(NameOf(RawData), GetType(Byte()), Nothing, False, enTableNames.DiagnosisFaultsData, False)>
    Public Overloads Property RawData As Byte()
        Get
            Return btarRawData
        End Get
        Set(value As Byte())
            btarRawData = value

        End Set
    End Property

    ''' <summary>
    ''' The property is named Name but maps to the column ParsedName.
    ''' </summary>
    <clsFieldDescriptor("ParsedName", GetType(String), "", False, enTableNames.DiagnosisFaultsData, False)>
    Public Property Name As String
        Get
            Return strParsedName
        End Get
        Set(value As String)
            strParsedName = value
        End Set
    End Property

    <clsFieldDescriptor(NameOf(ParsedData), GetType(String), "", False, enTableNames.DiagnosisFaultsData, False)>
    Public Property ParsedData As String


        Get
            Return strParsedData

        End Get
        Set(value As String)
            strParsedData = value
        End Set
    End Property

    ''' <summary>
    ''' Shares strParsedData with ParsedData, so setting either property changes both. It has no
    ''' descriptor, so its column mapping comes only through ParsedData.
    ''' </summary>
    Public Property FormattedValue As String

        Get
            Return strParsedData
        End Get
        Set(value As String)
            strParsedData = value
        End Set
    End Property

    <clsFieldDescriptor(NameOf(Length), GetType(Integer), 0, False, enTableNames.DiagnosisFaultsData, False)>
    Public Property FaultEntryLength As Integer
        Get
            Return intFaultEntryLength
        End Get
        Set(value As Integer)
            intFaultEntryLength = value
        End Set
    End Property

    <clsFieldDescriptor(NameOf(DiagVersion), GetType(String), "", False, enTableNames.DiagnosisFaultsData, False)>
    Public Property DiagVersionString As String
        Get
            Return strDiagVersion
        End Get
        Set(value As String)
            strDiagVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Parses DiagVersionString on each read. The default "0.0.0" gives 0.0.0. A string Version
    ''' cannot parse gives a default Version (0.0) instead of an exception.
    ''' </summary>
    Public ReadOnly Property DiagVersion As Version
        Get
            Dim verHW As New Version

            Try
                verHW = New Version(strDiagVersion)
            Catch ex As Exception

            End Try
            Return verHW
        End Get
    End Property

    <clsFieldDescriptor(NameOf(FaultEntryNum), GetType(Integer), -1, False, enTableNames.DiagnosisFaultsData, False)>
    Public Property FaultEntryNum As Integer
        Get
            Return intFaultEntryNum
        End Get
        Set(value As Integer)
            intFaultEntryNum = value
        End Set
    End Property

    ''' <summary>
    ''' The property FaultEntryFaultNumber maps to the column FaultEntry and is filled from
    ''' IFaultElement.FaultNum.
    ''' </summary>
    <clsFieldDescriptor("FaultEntry", GetType(Integer), -1, False, enTableNames.DiagnosisFaultsData, False)>
    Public Property FaultEntryFaultNumber As Integer
        Get
            Return intFaultEntry
        End Get
        Set(value As Integer)
            intFaultEntry = value
        End Set
    End Property

#Region "clone"
    ''' <summary>
    ''' Joins the raw bytes as decimal numbers with single spaces between them, for example bytes 1,
    ''' 16 and 255 give "1 16 255". The text is also kept in sNonParsedValues, which is reset on
    ''' each read.
    ''' </summary>
    Public Overrides ReadOnly Property NonParsedValue As String
        Get
            Dim blFirst As Boolean = True
            sNonParsedValues = ""

            For Each bt In RawData
                sNonParsedValues &= CStr(IIf(blFirst, "", " ")) & bt.ToString
                blFirst = False
            Next

            Return sNonParsedValues
        End Get
    End Property



    ''' <summary>
    ''' Uses a logged-fault count of 0, an operation time of 0 and non-detailed output.
    ''' </summary>
    Public Function transferDiagnosisFault2FaultEntry(oFWPlatformType As enFirmwarePlatform, oControlboxFaultEntryData As clsFaultEntryAbstract) As IFaultElement
        Return transferDiagnosisFault2FaultEntry(oFWPlatformType, oControlboxFaultEntryData, 0, 0, False)
    End Function

    ''' <summary>
    ''' The logged-fault count and operation time go onto the entry; bDetailed adds the
    ''' formatted raw data (LD members at LD level 3 or more).
    ''' </summary>
    Public Function transferDiagnosisFault2FaultEntry(oFWPlatformType As enFirmwarePlatform, oControlboxFaultEntryData As clsFaultEntryAbstract, iLoggedFaultsSinceClear As Integer, uiOperationTime As UInteger, bDetailed As Boolean) As IFaultElement

        Try

            ' The platform enum is cast to Communication.enFirmwareFamily, so the factory receives
            ' the same numeric value. The version, bytes, entry number and length all come from
            ' this row's stored fields.
            Dim oElement As IFaultElement = clsFaultEntryAbstract.createFaultDiagElement(CType(oFWPlatformType, Communication.enFirmwareFamily), DiagVersion, RawData, FaultEntryNum, FaultEntryLength, oControlboxFaultEntryData, bDetailed)
            oElement.LoggedFaultsSinceClear = iLoggedFaultsSinceClear
            oElement.OperationTime = uiOperationTime
            Return oElement
        Catch ex As Exception
            ' Any failure in the factory or in setting the counters is logged as handled. The
            ' caller then gets a no-fault element for the same family instead of an exception.
            Dim oResult = clsFaultEntryAbstract.createNoFaultDiagElement(CType(oFWPlatformType, Communication.enFirmwareFamily))

            clsHandledExceptionReport.logLog(Of clsLog)(ex, enLogType.Error, enLogStatus.Handled)

            Return oResult
        End Try
    End Function


    ''' <summary>
    ''' Builds a fresh row with ID -1 linked to the given diagnosis record. The element's RawData
    ''' reference is assigned directly, not copied.
    ''' </summary>
    Public Shared Function transferFaultEntry2DiagnosisFault(oFaultEntryElement As IFaultElement, intFK_DiagnosisDataID As Integer) As clsDiagnosisFaultsData
        Dim oResult As New clsDiagnosisFaultsData
        oResult.ID = -1
        oResult.FK_DiagnosisDataID = intFK_DiagnosisDataID

        oResult.RawData = oFaultEntryElement.RawData
        oResult.Name = oFaultEntryElement.Name
        oResult.ParsedData = oFaultEntryElement.FormattedValue
        oResult.FaultEntryLength = oFaultEntryElement.Length

        ' Stored as text so that DiagVersion can parse it back, for example a Version 2.1.0 is
        ' stored as "2.1.0" and read back as 2.1.0.
        oResult.DiagVersionString = oFaultEntryElement.DiagVersion.ToString
        oResult.FaultEntryNum = oFaultEntryElement.FaultEntryNum
        oResult.FaultEntryFaultNumber = oFaultEntryElement.FaultNum

        Return oResult
    End Function
#End Region


    Public Function toXML() As String Implements ISerializationInterface.toXML
        ' Serializes this instance to an XML string through clsXmlHelper.
        Return clsXmlHelper.getXmlStringFromObject(Of clsDiagnosisFaultsData)(Me, Nothing, Nothing, Nothing, False, True)
    End Function

    Public Overrides Function Clone() As Object
        ' MemberwiseClone is shallow, so the clone shares the same RawData byte array as the
        ' original.
        Return MyBase.MemberwiseClone
    End Function
    ''' <summary>Decodes the stored entry with the fault entry parser and keeps its text in ParsedData.</summary>
    Public Sub parseRawData(oFWPlatformType As enFirmwarePlatform, oFaultEntryParser As clsFaultEntryAbstract, bDetailed As Boolean)
        ' Counters are zero because only the formatted text is used here.
        Dim oElement As IFaultElement = transferDiagnosisFault2FaultEntry(oFWPlatformType, oFaultEntryParser, 0, 0, bDetailed)
        ' On a factory failure this still receives the no-fault element, so ParsedData takes that
        ' element's FormattedValue.
        If oElement IsNot Nothing Then ParsedData = oElement.FormattedValue
    End Sub

End Class
End Namespace
