' Holds one front-end parameter set definition as a database record and serializes it to XML. The
' two-argument constructor takes a kind and a clsOneMCDParameterSet, then reads the version, build
' number, magic number and branding from fixed parameter IDs in that set. Properties carrying
' clsFieldDescriptor map to columns of the LogicDriveAFParameterDefinition table, and paired
' properties keep integer columns and their enum views on one value. toXML writes the field tags,
' the set's plain parameters and a Base64 binary image taken from the helper. It needs that
' helper, so only an object built with the two-argument constructor can be serialized.
Option Strict On
Option Explicit On
Imports System.Text
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
    ''' <summary>
    ''' This class represents the definition (Parameters + Version of them) the Active Front End needs to run. 
    ''' In the Binary representation the full parameter set will reside inside here.
    ''' It contains the SQLDBXML-Store
    ''' </summary>
    <clsClassDescriptorAttribut(enTableNames.LogicDriveAFParameterDefinition)>
    Public Class clsLOGICdriveAFParameterDefinition
        Implements ISerializationInterface
        Implements IParameterSetDefinition

#Region "Property Deklarations"
        ''' <summary>
        ''' -1 means no database ID has been assigned yet.
        ''' </summary>
        Private iID As Integer = -1

        Private eKind As EnumParameterKind = EnumParameterKind.Undefined
        ''' <summary>
        ''' Assigned only by the two-argument constructor; parseValues and toXML read through it.
        ''' </summary>
        Private oListHelperObj As clsOneMCDParameterSet
        Private oParameterVersion As System.Version = New Version(0, 0, 0)
        Private iBuildNr As Integer = 0
        Private iMagicNumber As Integer = 0
        Private iBranding As Integer = 0

        ''' <summary>
        ''' lstParameter and dictParameterDictionary are kept in step only by the ParameterList
        ''' setter.
        ''' </summary>
        Private lstParameter As List(Of IAFParameter) = New List(Of IAFParameter)
        Private bBinaryData() As Byte = {}

        Private iFK_ControlBoxID As Integer = -1
        Private iFirmwareplatform_Type As Integer = -1
        Private oFirmwareplatform_Type As Communication.Communication.EnumFWPlatformType

        Property FullParameterSet As Boolean = True Implements IParameterSetDefinition.FullParameterSet

        Private dictParameterDictionary As Dictionary(Of Integer, IAFParameter) = New Dictionary(Of Integer, IAFParameter)
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Be aware of any special attributes with default values
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' The helper and kind must be stored before parseValues runs, because parseValues reads
        ''' both.
        ''' </summary>
        Sub New(eParameterKind As EnumParameterKind, oListHelper As clsOneMCDParameterSet)
            oListHelperObj = oListHelper
            eKind = eParameterKind
            parseValues()
        End Sub

        ''' <summary>
        ''' Each value is read in its own Try, so a conversion failure resets only that value, and
        ''' the version to 0.0.0, while the others keep what they read.
        ''' </summary>
        Private Sub parseValues()

            Try
                Select Case ParameterKindEn
                    Case EnumParameterKind.Adaptive
                        Dim iMajor As Integer = 0 : Dim iMinor As Integer = 0 : Dim iBuild As Integer = 0
                        ' For adaptive sets the version comes from parameters 6000 (major) and
                        ' 6001 (minor); the build part stays 0, and the version becomes 0.0.0
                        ' unless both IDs are present.
                        If oListHelperObj.ParameterReference.ContainsKey(6000) And oListHelperObj.ParameterReference.ContainsKey(6001) Then
                            iMajor = CInt(oListHelperObj.ParameterReference.Item(6000).Value)
                            iMinor = CInt(oListHelperObj.ParameterReference.Item(6001).Value)

                            oParameterVersion = New Version(iMajor, iMinor, iBuild)

                        Else
                            oParameterVersion = New Version(0, 0, 0)
                        End If

                    Case EnumParameterKind.Factory
                        Dim iMajor As Integer = 0 : Dim iMinor As Integer = 0 : Dim iBuild As Integer = 0
                        ' For factory sets parameters 7000, 7001 and 7002 give major, minor and
                        ' build; for example values 2, 3 and 1 give version 2.3.1. If any of the
                        ' three IDs is missing, the version is 0.0.0.
                        If oListHelperObj.ParameterReference.ContainsKey(7000) And oListHelperObj.ParameterReference.ContainsKey(7001) And oListHelperObj.ParameterReference.ContainsKey(7002) Then
                            iMajor = CInt(oListHelperObj.ParameterReference.Item(7000).Value)
                            iMinor = CInt(oListHelperObj.ParameterReference.Item(7001).Value)
                            iBuild = CInt(oListHelperObj.ParameterReference.Item(7002).Value)

                            oParameterVersion = New Version(iMajor, iMinor, iBuild)

                        Else
                            oParameterVersion = New Version(0, 0, 0)
                        End If

                    Case Else
                        oParameterVersion = New Version(0, 0, 0)
                End Select

            Catch ex As Exception
                ' Any exception while reading, such as a value CInt cannot convert, leaves the
                ' version at 0.0.0.
                oParameterVersion = New Version(0, 0, 0)
            End Try

            Try
                ' Build number, magic number and branding are read only for factory sets, from IDs
                ' 7003, 7006 and 7004.
                If (ParameterKindEn = EnumParameterKind.Factory) AndAlso oListHelperObj.ParameterReference.ContainsKey(7003) Then
                    iBuildNr = CInt(oListHelperObj.ParameterReference.Item(7003).Value)
                Else
                    iBuildNr = 0
                End If
            Catch ex As Exception
                iBuildNr = 0
            End Try

            Try
                If (ParameterKindEn = EnumParameterKind.Factory) AndAlso oListHelperObj.ParameterReference.ContainsKey(7006) Then
                    iMagicNumber = CInt(oListHelperObj.ParameterReference.Item(7006).Value)
                Else
                    iMagicNumber = 0
                End If
            Catch ex As Exception
                iMagicNumber = 0
            End Try

            Try
                If (ParameterKindEn = EnumParameterKind.Factory) AndAlso oListHelperObj.ParameterReference.ContainsKey(7004) Then
                    iBranding = CInt(oListHelperObj.ParameterReference.Item(7004).Value)
                Else
                    ' Branding falls back to 255 when it is absent or unreadable, not to 0 like
                    ' the other values.
                    iBranding = 255
                End If

            Catch ex As Exception
                iBranding = 255
            End Try

        End Sub

#End Region
#Region "Properties"
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.LogicDriveAFParameterDefinition, True)>
        Public Property ID As Integer
            Get
                Return iID
            End Get
            Set(value As Integer)
                iID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_ControlboxID", GetType(Integer), -1, True, enTableNames.LogicDriveAFParameterDefinition, True)>
        Public Property FK_ControlBoxID As Integer
            Get
                Return iFK_ControlBoxID
            End Get
            Set(value As Integer)
                iFK_ControlBoxID = value
            End Set
        End Property


        ''' <summary>
        ''' The integer column and Firmwareplatform_TypEn update each other. Each setter stores its
        ''' own field first and calls the other only when the values differ. Example: setting 3
        ''' stores 3, finds the enum view different and sets it to 3; that setter then finds the
        ''' integer already equal to 3 and stops, so the calls do not recurse.
        ''' </summary>
        <clsFieldDescriptor("Fimwareplattform_Type", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property Firmwareplatform_Type As Integer
            Get
                Return iFirmwareplatform_Type
            End Get
            Set(value As Integer)
                iFirmwareplatform_Type = value
                If Firmwareplatform_TypEn <> value Then
                    Firmwareplatform_TypEn = CType(value, Communication.Communication.EnumFWPlatformType)
                End If

            End Set
        End Property

        Public Property Firmwareplatform_TypEn As Communication.Communication.EnumFWPlatformType
            Get
                Return oFirmwareplatform_Type
            End Get
            Set(value As Communication.Communication.EnumFWPlatformType)
                oFirmwareplatform_Type = value
                If Firmwareplatform_Type <> value Then
                    Firmwareplatform_Type = CInt(value)
                End If
            End Set
        End Property


        Public Property ParameterKindEn As EnumParameterKind
            Get
                Return eKind
            End Get
            Set(value As EnumParameterKind)
                eKind = value
            End Set
        End Property

        ''' <summary>
        ''' Integer column view of the same eKind field that ParameterKindEn exposes, so no syncing
        ''' between the two is needed.
        ''' </summary>
        <clsFieldDescriptor("FK_F_ParameterKind", GetType(Integer), EnumParameterKind.Undefined, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property ParameterKind As Integer
            Get
                Return CInt(eKind)
            End Get
            Set(value As Integer)
                eKind = CType(value, EnumParameterKind)
            End Set
        End Property

        ''' <summary>
        ''' Returns the version set of the parameter set which obeys the Software-Versioning. M.Bu.P.
        ''' M,Bu,P are fields of probably 1 value to 2-3 values.
        ''' </summary>
        Public ReadOnly Property ParameterVersion As System.Version
            Get
                Return oParameterVersion
            End Get
        End Property


        ''' <summary>
        ''' Every kind formats the version as Major.Minor.Build. That works because parseValues and
        ''' this setter always give the version a build part, which ToString(3) needs.
        ''' </summary>
        <clsFieldDescriptor("Revision", GetType(String), "", False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property ParameterVersionAsString As String
            Get
                Select Case ParameterKindEn
                    Case EnumParameterKind.Adaptive
                        Return ParameterVersion.ToString(3)

                    Case EnumParameterKind.Factory
                        Return ParameterVersion.ToString(3)

                    Case Else
                        Return ParameterVersion.ToString(3)
                End Select
            End Get
            Set(value As String)
                Try
                    ' A string such as "1.2" parses with Build -1 and becomes 1.2.0. A null or
                    ' malformed string throws inside the Try and gives 0.0.0.
                    oParameterVersion = New Version(value)
                    ' A missing build part is taken as 0.
                    If oParameterVersion.Build < 0 Then oParameterVersion = New Version(oParameterVersion.Major, oParameterVersion.Minor, 0)
                Catch ex As Exception
                    oParameterVersion = New Version(0, 0, 0)
                End Try
            End Set
        End Property


        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property BuildNr As Integer
            Get
                Return iBuildNr
            End Get
            Set(value As Integer)
                iBuildNr = value
            End Set
        End Property

        <clsFieldDescriptor("Magicnumber", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property Magicnumber As Integer
            Get
                Return iMagicNumber
            End Get
            Set(value As Integer)
                iMagicNumber = value
            End Set
        End Property

        <clsFieldDescriptor("Branding", GetType(Integer), -1, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property Branding As Integer
            Get
                Return iBranding
            End Get
            Set(value As Integer)
                iBranding = value
            End Set
        End Property

        Public Property BrandingEn As enBranding
            Get
                Return CType(iBranding, enBranding)
            End Get
            Set(value As enBranding)
                iBranding = CInt(value)
            End Set
        End Property


        ''' <summary>
        ''' Set together with the parameter of type AFParameter.
        ''' </summary>
        Public Property ParameterList As IEnumerable(Of IAFParameter) Implements IParameterSetDefinition.ParameterList
            Get
                Return lstParameter
            End Get
            Set(value As IEnumerable(Of IAFParameter))
                ' The sequence is copied into a new list, so later changes to the caller's
                ' collection are not seen. Passing Nothing makes ToList throw.
                lstParameter = value.ToList()

                buildParameterDictionary()
            End Set
        End Property


        ''' <summary>
        ''' Set together with the parameter of type byte().
        ''' </summary>
        Public Property ParameterImage As Byte()
            Get
                Return bBinaryData
            End Get
            Set(value() As Byte)
                bBinaryData = value
            End Set
        End Property


        ''' <summary>
        ''' Returns a dictionary representation of the Parameterlist for a faster access using a quick access with a key.
        ''' </summary>
        Public ReadOnly Property ParameterDictionary As Dictionary(Of Integer, IAFParameter)
            Get
                Return dictParameterDictionary
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the lookup from scratch each time the list is set, so entries from an earlier
        ''' list never remain.
        ''' </summary>
        Private Sub buildParameterDictionary()
            dictParameterDictionary = New Dictionary(Of Integer, IAFParameter)

            For Each oParameter In ParameterList

                ' When IDs repeat, only the first parameter with that ID goes into the dictionary;
                ' later ones remain only in the list.
                If Not dictParameterDictionary.ContainsKey(oParameter.ID) Then
                    dictParameterDictionary.Add(oParameter.ID, oParameter)

                End If
            Next
        End Sub

#End Region

#Region "Functions which implements the interface of SQLSerializableItem"

        ''' <summary>
        ''' Writes the opening tag, the field tags taken from the descriptor-tagged properties, the
        ''' helper's plain parameters and the binary image, then the closing tags. It also updates
        ''' ParameterImage as a side effect.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim sbr As StringBuilder = New StringBuilder
            sbr.Append(clsXmlHelper.getOpenXmlTag("ldldafparam"))



            '<field-Tags speichern>
            sbr.Append(clsXmlHelper.getXmlStringFromObject(Of clsLOGICdriveAFParameterDefinition)(Me, Nothing, Nothing, Nothing, False, False))
            For Each oParameter As LOGICdriveParameter In oListHelperObj
                ' Header and CRC header entries are left out; only entries of type Parameter are
                ' written.
                If oParameter.ParameterTypEnum = EnumParameterType.Parameter Then
                    sbr.Append(oParameter.toXML())
                End If
            Next
            '</field-tags>

            '<parameterImage>
            Dim bDummy() As Byte = {}
            ' ParseDataToAByteArray fills bDummy through its ByRef argument. Its result decides
            ' whether the image is stored and written as Base64 inside a CDATA section.
            If oListHelperObj.ParseDataToAByteArray(bDummy) Then
                bBinaryData = bDummy
                Dim sBase64String As String = Convert.ToBase64String(bDummy)

                ' The attribute string is empty for this set, so the element opens as
                ' "<parameterImage >".
                Dim sAttributeString As String = "parameterImage " + GetImageAttributeString()
                sbr.Append("<" + sAttributeString + ">")
                sbr.Append(clsXmlHelper.getCDataEncoded(sBase64String))
                sbr.Append("</parameterImage>")
            Else
                bBinaryData = {}
                ' Without an image the method throws instead of returning partial XML, and
                ' ParameterImage is left empty.
                Throw New Exception("Binary data not available")
            End If
            '</parameterImage>

            sbr.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsLOGICdriveAFParameterDefinition)))
            ' The object's closing tag has to come before the closing "ldldafparam" tag, mirroring
            ' the order in which they were opened.
            sbr.Append(clsXmlHelper.getClosingTag("ldldafparam"))

            toXML = sbr.ToString
        End Function


        ''' <summary>
        ''' Returns the attribute text placed after the parameterImage element name; for this set it
        ''' is always empty.
        ''' </summary>
        Private Function GetImageAttributeString() As String
            'For this parameterset we don't need version information
            Return ""
        End Function


#End Region

    End Class
End Namespace
