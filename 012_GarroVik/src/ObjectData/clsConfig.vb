Option Explicit On
Imports Garrovik.Tools.Utilities
Imports System.Xml.Serialization
Imports System.Drawing
Imports System.Text

Imports System.Windows.Forms
Imports Garrovik.SQLDBXMLStore
Namespace ObjectData

    ''' <summary>
    ''' Maps one row of the Config table: each property with a clsFieldDescriptor names its column
    ''' there, while the Hs…, …Revision, FileName and ToString members are computed from the stored
    ''' strings on every read.
    ''' </summary>
    <Serializable()> _
    <clsClassDescriptorAttribut(enTableNames.Config)> _
    Public Class clsConfig : Implements ISerializationInterface

#Region "Properties"

        ''' <summary>
        ''' The descriptor gives -1 as the default for this key. The backing field is a plain
        ''' Integer, though, so a new instance reads 0 until something assigns it.
        ''' </summary>
        <clsFieldDescriptor("ID", GetType(Int32), -1, True, enTableNames.Config, True)> _
        Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property

        ''' <summary>
        ''' Has no field descriptor, so it is not a column of the Config table. The data lives in
        ''' clsConfigData, linked through FK_ConfigID.
        ''' </summary>
        Public Property ConfigData() As clsConfigData
            Get
                Return oConfigData
            End Get
            Set(ByVal value As clsConfigData)
                oConfigData = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as raw text with no validation; it is turned into a Version only when
        ''' CTMinRevision is read, so malformed text can be saved and loaded unchanged.
        ''' </summary>
        <clsFieldDescriptor("CTMin", GetType(String), "", False, enTableNames.Config, False)> _
        Public Property CTMinRev() As String
            Get
                Return sCTMinVersion
            End Get
            Set(ByVal value As String)
                sCTMinVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Returns TRUE if the setup has a correct CTMin revision
        ''' </summary>
        Public ReadOnly Property HasCTMinRevison() As Boolean
            Get
                Return CTMinRev <> "" AndAlso CTMinRevision > New Version(0, 0, 0, 0)
            End Get
        End Property

        ''' <summary>
        ''' Parsed again on every access, with nothing cached. Any exception from the parser is
        ''' swallowed, so callers cannot tell unparseable text from a genuine 0.0.0.0.
        ''' </summary>
        Public ReadOnly Property CTMinRevision() As Version
            Get
                Try
                    Return clsConvert.getParsedVersion(CTMinRev, 4)
                Catch exp As Exception
                    Return New Version(0, 0, 0, 0)
                End Try
            End Get
        End Property
        <clsFieldDescriptor("CTMax", GetType(String), "", False, enTableNames.Config, False)> _
        Public Property CTMaxRev() As String
            Get
                Return sCTMaxVersion
            End Get
            Set(ByVal value As String)
                sCTMaxVersion = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as HasCTMinRevison, applied to the CTMax column. Nothing here checks that the
        ''' maximum is at least the minimum.
        ''' </summary>
        Public ReadOnly Property HasCTMaxRevison() As Boolean
            Get
                Return CTMaxRev <> "" AndAlso CTMaxRevision > New Version(0, 0, 0, 0)
            End Get
        End Property


        Public ReadOnly Property CTMaxRevision() As Version
            Get
                Try
                    Return clsConvert.getParsedVersion(CTMaxRev, 4)
                Catch exp As Exception
                    Return New Version(0, 0, 0, 0)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' ConfigRevision supplies the leading part of both FileName and ToString, so an unset
        ''' value gives names that start with " (".
        ''' </summary>
        <clsFieldDescriptor("ConfigRevision", GetType(String), "", False, enTableNames.Config, False)> _
        Public Property ConfigRevision As String
            Get
                Return sConfigRevision
            End Get
            Set(ByVal value As String)
                sConfigRevision = value
            End Set
        End Property


        <clsFieldDescriptor("SourceDB", GetType(String), "", False, enTableNames.Config, False)> _
        Public Property SourceDB As String
            Get
                Return sSourceDB
            End Get
            Set(ByVal value As String)
                sSourceDB = value
            End Set
        End Property
        <clsFieldDescriptor("Description", GetType(String), "", False, enTableNames.Config, False)> _
        Public Property Description As String
            Get
                Return sDescription
            End Get
            Set(ByVal value As String)
                sDescription = value
            End Set
        End Property
        <clsFieldDescriptor("Description2", GetType(String), "", False, enTableNames.Config, False)> _
        Public Property Description2 As String
            Get
                Return sDescription2
            End Get
            Set(ByVal value As String)
                sDescription2 = value
            End Set
        End Property
        ''' <summary>
        ''' The descriptor default is False, which matches the default of the Boolean backing field,
        ''' so an unloaded record reads as inactive.
        ''' </summary>
        <clsFieldDescriptor("Active", GetType(Boolean), False, False, enTableNames.Config, False)> _
        Public Property Active As Boolean
            Get
                Return bActive
            End Get
            Set(ByVal value As Boolean)
                bActive = value
            End Set
        End Property

        Public ReadOnly Property FileName As String
            Get
                ' Example: revision "2.1" from source "Main" gives "2.1 (Main).zip". Unlike
                ' ToString, an empty source still adds " ()", as in "2.1 ().zip".
                Return ConfigRevision & " (" & SourceDB & ").zip"
            End Get
        End Property


        Public Overrides Function ToString() As String
            ' The source suffix appears only when SourceDB is non-empty, e.g. "2.1 (Main)" or just
            ' "2.1".
            Return ConfigRevision & IIf(SourceDB <> "", " (" & SourceDB & ")", "")
        End Function
#End Region

#Region "Functions"

        ''' <summary>
        ''' ConfigData has no descriptor, so it is presumably not written by this method; the file
        ''' blobs travel separately through clsConfigData.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim strXML As StringBuilder = New StringBuilder
            ' The object is written through a different overload of the helper, and the closing
            ' tag is appended separately in the next step.
            strXML.Append(clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))
            ' Me.GetType takes the runtime type rather than clsConfig, so a derived class would
            ' get its own type's closing tag.
            strXML.Append(clsXmlHelper.getClosingTagFromObject(Me.GetType))
            Return strXML.ToString()
        End Function


#End Region

#Region "Private"
        ''' <summary>
        ''' Starts at 0, not at the descriptor default of -1, unless the store or a caller sets it.
        ''' </summary>
        Private intID As Integer

        ''' <summary>
        ''' These strings start as Nothing. VB compares Nothing as equal to "", so an unset CTMinRev
        ''' or CTMaxRev makes the matching HasCT…Revison False without any parsing.
        ''' </summary>
        Private sCTMinVersion As String
        Private sCTMaxVersion As String
        Private sConfigRevision As String
        Private sSourceDB As String
        Private sDescription As String
        Private sDescription2 As String
        Private bActive As Boolean
        ''' <summary>
        ''' Nothing until a caller assigns it. Nothing in this class loads it from the FK relation.
        ''' </summary>
        Private oConfigData As clsConfigData

#End Region

    End Class

    ''' <summary>
    ''' Holds the three binary payloads that belong to one Config row. The relation is declared only
    ''' through descriptor attributes; this class holds no reference back to clsConfig.
    ''' </summary>
    <Serializable()> _
   <clsClassDescriptorAttribut(enTableNames.ConfigData)> _
    Public Class clsConfigData
        ''' <summary>
        ''' Descriptor-only field mapping FK_ConfigID to the ID column of the Config table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ConfigID", enTableNames.Config, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
        Private Shared oFKConfig As Object
#Region "Properties"
        ''' <summary>
        ''' Same descriptor shape as clsConfig.ID, but it targets the ConfigData table.
        ''' </summary>
        <clsFieldDescriptor("ID", GetType(Int32), -1, True, enTableNames.ConfigData, True)> _
 Public Property ID() As Integer
            Get
                Return intID
            End Get
            Set(ByVal value As Integer)
                intID = value
            End Set
        End Property
        ''' <summary>
        ''' Carries the same key flag as ID in its descriptor.
        ''' </summary>
        <clsFieldDescriptor("FK_ConfigID", GetType(Int32), -1, True, enTableNames.ConfigData, True)> _
 Public Property FK_ConfigID() As Integer
            Get
                Return intFK_ConfigID
            End Get
            Set(ByVal value As Integer)
                ' Accepts any integer. Nothing here checks that a Config row with that ID exists.
                intFK_ConfigID = value
            End Set
        End Property
        ''' <summary>
        ''' The three file blobs default to Nothing when the column is empty, so readers must handle
        ''' a missing array.
        ''' </summary>
        <clsFieldDescriptor("ParameterConfig", GetType(Byte()), Nothing, False, enTableNames.ConfigData, False)> _
 Public Property ParameterConfig() As Byte()
            Get
                Return btParameterConfig
            End Get
            Set(ByVal value As Byte())
                ' Arrays are reference types, so the caller's array is stored without copying.
                ' Later changes to that array show through this property, and through the blob
                ' sent to the store.
                btParameterConfig = value
            End Set
        End Property
        <clsFieldDescriptor("ParameterHelp", GetType(Byte()), Nothing, False, enTableNames.ConfigData, False)> _
Public Property ParameterHelp() As Byte()
            Get
                Return btParameterHelp
            End Get
            Set(ByVal value As Byte())
                ' Same reference semantics as ParameterConfig: the help blob is shared with
                ' whoever supplied it.
                btParameterHelp = value
            End Set
        End Property
        <clsFieldDescriptor("Firmware", GetType(Byte()), Nothing, False, enTableNames.ConfigData, False)> _
        Public Property Firmware() As Byte()
            Get
                Return btFirmware
            End Get
            Set(ByVal value As Byte())
                ' The firmware array is kept as given, with no size or content check. It may be
                ' Nothing or empty.
                btFirmware = value
            End Set
        End Property

#End Region
#Region "Private"
        ''' <summary>
        ''' Both integer fields start at 0, not at the -1 descriptor default, so a fresh instance
        ''' has FK_ConfigID 0 until it is linked.
        ''' </summary>
        Private intID As Integer
        Private btParameterConfig() As Byte
        Private btParameterHelp() As Byte
        Private btFirmware() As Byte
        Private intFK_ConfigID As Integer
#End Region

    End Class
End Namespace
