' Holds one stored parameter definition (kind, version, build number, magic number, branding,
' firmware platform and binary image) and writes it out as XML. The constructor taking a kind and
' a clsOneMCDParameterSet calls parseValues, which reads the version and the other header values
' from that set's ParameterReference under fixed keys. When keys are missing or conversion fails,
' it falls back to zero values and branding 255. Several values are exposed as an integer property
' for the clsFieldDescriptor attributes and an enum property over the same field. toXML walks the
' same helper set to emit the object's fields, each parameter of type Parameter, and the set's
' byte image as base64, so it needs an instance built with a helper.
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Communication
Imports GarroVik.Communication.Communication

Namespace ObjectData
    <clsClassDescriptor(enTableNames.LogicDriveAFParameterDefinition)>
    Public Class clsLOGICdriveAFParameterDefinition
        Implements ISerializationInterface
        Implements IParameterSetDefinition

        ''' <summary>
        ''' Stays -1 until the ID property is assigned.
        ''' </summary>
        Private iID As Integer = -1
        Private eKind As EnumParameterKind = EnumParameterKind.Undefined
        ''' <summary>
        ''' Set only by the second constructor; parseValues and toXML both read from it.
        ''' </summary>
        Private oListHelperObj As clsOneMCDParameterSet
        ''' <summary>
        ''' Every assignment to this field in the class yields a version with a build part, which
        ''' ConfigVersion's ToString(3) requires.
        ''' </summary>
        Private oParameterVersion As System.Version = New System.Version(0, 0, 0)
        Private iBuildNr As Integer = 0
        Private iMagicNumber As Integer = 0
        Private iBranding As Integer = 0
        ''' <summary>
        ''' The list and dictParameterDictionary are kept in step only through the ParameterList
        ''' setter; until it is used, the dictionary is empty.
        ''' </summary>
        Private lstParameter As List(Of IAFParameter) = New List(Of IAFParameter)()
        Private bBinaryData As Byte() = New Byte() {}
        Private iFK_ControlBoxID As Integer = -1
        Private iFirmwareplatform_Type As Integer = -1
        Private oFirmwareplatform_Type As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType
        Private _FullParameterSet As Boolean = True
        Private _FilePath As String = ""
        Private dictParameterDictionary As Dictionary(Of Integer, IAFParameter) = New Dictionary(Of Integer, IAFParameter)()


        ''' <summary>
        ''' Leaves the helper Nothing, the kind Undefined and the version 0.0.0; values then arrive
        ''' through the properties.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The kind has to be stored before parseValues runs, because every branch there depends on
        ''' ParameterKindEn.
        ''' </summary>
        Public Sub New(eParameterKind As EnumParameterKind, oListHelper As clsOneMCDParameterSet)
            oListHelperObj = oListHelper
            eKind = eParameterKind
            parseValues()
        End Sub


        ''' <summary>
        ''' Four independent Try blocks, so a failure while reading one value resets only that value
        ''' and the others are still read.
        ''' </summary>
        Private Sub parseValues()
            Try
                Select Case ParameterKindEn
                    Case EnumParameterKind.Adaptive
                        Dim iMajor As Integer = 0
                        Dim iMinor As Integer = 0
                        ' Both keys must exist, otherwise the version falls back to 0.0.0. For
                        ' example, values 2 under 6000 and 5 under 6001 give version 2.5.0.
                        If _
                            Me.oListHelperObj.ParameterReference.ContainsKey(6000) And
                            Me.oListHelperObj.ParameterReference.ContainsKey(6001) Then
                            ' A value CInt cannot convert, or a negative part rejected by the
                            ' Version constructor, raises an exception and ends in the Catch block
                            ' with 0.0.0.
                            iMajor = CInt(Me.oListHelperObj.ParameterReference(6000).Value)
                            iMinor = CInt(Me.oListHelperObj.ParameterReference(6001).Value)
                            Me.oParameterVersion = New System.Version(iMajor, iMinor, 0)
                        Else
                            Me.oParameterVersion = New System.Version(0, 0, 0)
                        End If
                    Case EnumParameterKind.Factory
                        Dim iMajor As Integer = 0
                        Dim iMinor As Integer = 0
                        Dim iBuild As Integer = 0
                        ' All three keys are required. For example, 1, 4 and 12 under 7000, 7001
                        ' and 7002 give version 1.4.12.
                        If _
                            Me.oListHelperObj.ParameterReference.ContainsKey(7000) And
                            Me.oListHelperObj.ParameterReference.ContainsKey(7001) And
                            Me.oListHelperObj.ParameterReference.ContainsKey(7002) Then
                            iMajor = CInt(Me.oListHelperObj.ParameterReference(7000).Value)
                            iMinor = CInt(Me.oListHelperObj.ParameterReference(7001).Value)
                            iBuild = CInt(Me.oListHelperObj.ParameterReference(7002).Value)
                            Me.oParameterVersion = New System.Version(iMajor, iMinor, iBuild)
                        Else
                            Me.oParameterVersion = New System.Version(0, 0, 0)
                        End If
                    ' Undefined and any other kind always get 0.0.0.
                    Case Else
                        Me.oParameterVersion = New System.Version(0, 0, 0)
                End Select
            Catch ex As Exception
                ' Ignore if a version parameter is not found, that hints for an incompatible or broken file
                Me.oParameterVersion = New System.Version(0, 0, 0)
            End Try

            Try
                If (Me.ParameterKindEn = EnumParameterKind.Factory) Then
                    ' The build number is read only for the Factory kind, from key 7003; in every
                    ' other case it is 0.
                    If (Me.oListHelperObj.ParameterReference.ContainsKey(7003)) Then
                        Me.iBuildNr = CInt(Me.oListHelperObj.ParameterReference(7003).Value)
                    Else
                        Me.iBuildNr = 0
                    End If
                Else
                    Me.iBuildNr = 0
                End If
            Catch ex As Exception
                Me.iBuildNr = 0
            End Try

            Try
                If (Me.ParameterKindEn = EnumParameterKind.Factory) Then
                    ' The magic number follows the same rule, from key 7006.
                    If (Me.oListHelperObj.ParameterReference.ContainsKey(7006)) Then
                        Me.iMagicNumber = CInt(Me.oListHelperObj.ParameterReference(7006).Value)
                    Else
                        Me.iMagicNumber = 0
                    End If
                Else
                    Me.iMagicNumber = 0
                End If
            Catch ex As Exception
                Me.iMagicNumber = 0
            End Try

            Try
                If (Me.ParameterKindEn = EnumParameterKind.Factory) Then
                    ' Branding comes from key 7004 for the Factory kind. Every fallback in this
                    ' block uses 255, while the field descriptor on Branding lists -1 as its
                    ' default.
                    If (Me.oListHelperObj.ParameterReference.ContainsKey(7004)) Then
                        Me.iBranding = CInt(Me.oListHelperObj.ParameterReference(7004).Value)
                    Else
                        Me.iBranding = 255
                    End If
                Else
                    Me.iBranding = 255
                End If
            Catch ex As Exception
                Me.iBranding = 255
            End Try
        End Sub

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.LogicDriveAFParameterDefinition, True)>
        Public Property ID() As Integer
            Get
                Return iID
            End Get
            Set(value As Integer)
                iID = value
            End Set
        End Property

        <clsFieldDescriptor("FK_ControlboxID", GetType(Integer), -1, True, enTableNames.LogicDriveAFParameterDefinition, True)>
        Public Property FK_ControlBoxID() As Integer
            Get
                Return iFK_ControlBoxID
            End Get
            Set(value As Integer)
                iFK_ControlBoxID = value
            End Set
        End Property

        <clsFieldDescriptor("Fimwareplattform_Type", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property Firmwareplatform_Type() As Integer
            Get
                Return iFirmwareplatform_Type
            End Get
            Set(ByVal value As Integer)
                iFirmwareplatform_Type = value
                ' Each setter calls the other only when the values differ, so syncing the integer
                ' and the enum stops after one round. Any integer is accepted, even one that names
                ' no member of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType.
                If Not CInt(Firmwareplatform_TypEn) = value Then
                    Firmwareplatform_TypEn = CType(value, Global.GarroVik.FlashTool.DataTypes.EFWPlatformType)
                End If
            End Set
        End Property

        Public Property Firmwareplatform_TypEn As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType
            Get
                Return oFirmwareplatform_Type
            End Get
            Set(ByVal value As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType)
                oFirmwareplatform_Type = value
                If Me.Firmwareplatform_Type <> CInt(value) Then
                    Me.Firmwareplatform_Type = CInt(value)
                End If
            End Set
        End Property

        Public Property ParameterKindEn() As EnumParameterKind
            Get
                Return eKind
            End Get
            Set(value As EnumParameterKind)
                eKind = value
            End Set
        End Property

        Public Property FullParameterSet As Boolean Implements IParameterSetDefinition.FullParameterSet
            Get
                Return _FullParameterSet
            End Get
            Set(ByVal value As Boolean)
                _FullParameterSet = value
            End Set
        End Property

        <clsFieldDescriptor("FK_F_ParameterKind", GetType(Integer), EnumParameterKind.Undefined, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property ParameterKind() As Integer
            Get
                ' ParameterKind and ParameterKindEn share eKind. The integer setter casts any
                ' value, including ones that name no EnumParameterKind member.
                Return CInt(eKind)
            End Get
            Set(value As Integer)
                eKind = CType(value, EnumParameterKind)
            End Set
        End Property

        Public ReadOnly Property ParameterVersion() As System.Version
            Get
                Return Me.oParameterVersion
            End Get
        End Property

        <clsFieldDescriptor("Revision", GetType(String), "", False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property ConfigVersion() As String Implements IParameterSetDefinition.ConfigVersion
            Get
                Dim sConfig As String = ""
                ' Each kind yields the same three-part text; for example, version 2.5.0 gives
                ' "2.5.0".
                Select Case Me.ParameterKindEn
                    Case EnumParameterKind.Adaptive
                        sConfig = Me.ParameterVersion.ToString(3)
                    Case EnumParameterKind.Factory
                        sConfig = Me.ParameterVersion.ToString(3)
                    Case Else
                        sConfig = Me.ParameterVersion.ToString(3)
                End Select
                Return sConfig
            End Get
            Set(value As String)
                Try
                    Me.oParameterVersion = New System.Version(value)
                    ' A missing build part is taken as 0.
                    If Me.oParameterVersion.Build < 0 Then
                        Me.oParameterVersion = New System.Version(Me.oParameterVersion.Major, Me.oParameterVersion.Minor, 0)
                    End If
                Catch ex As Exception
                    Me.oParameterVersion = New System.Version(0, 0, 0)
                End Try

            End Set
        End Property

        Public Property FilePath() As String Implements IParameterSetDefinition.FilePath
            Get
                Return _FilePath
            End Get
            Set(ByVal value As String)
                _FilePath = value
            End Set
        End Property

        <clsFieldDescriptor("BuildNr", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property BuildNr() As Integer
            Get
                Return Me.iBuildNr
            End Get
            Set(value As Integer)
                Me.iBuildNr = value
            End Set
        End Property

        <clsFieldDescriptor("Magicnumber", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property Magicnumber() As Integer
            Get
                Return Me.iMagicNumber
            End Get
            Set(value As Integer)
                Me.iMagicNumber = value
            End Set
        End Property


        <clsFieldDescriptor("Branding", GetType(Integer), -1, False, enTableNames.LogicDriveAFParameterDefinition, False)>
        Public Property Branding() As Integer
            Get
                Return Me.iBranding
            End Get
            Set(value As Integer)
                Me.iBranding = value
            End Set
        End Property

        Public Property BrandingEn() As enBranding
            Get
                ' Casts whatever integer is stored, including the 255 fallback from parseValues,
                ' without checking that it names an enBranding member.
                Return CType(Me.iBranding, enBranding)
            End Get
            Set(value As enBranding)
                Me.iBranding = CInt(value)
            End Set
        End Property

        Public Property ParameterList() As IEnumerable(Of IAFParameter) Implements IParameterSetDefinition.ParameterList
            Get
                Return Me.lstParameter
            End Get
            Set(value As IEnumerable(Of IAFParameter))
                ' ToList copies the incoming sequence into a new list, so later changes to the
                ' caller's collection do not reach this object. The dictionary is then rebuilt
                ' from the copy.
                Me.lstParameter = value.ToList()
                buildParameterDictionary()
            End Set
        End Property

        Public Property ParameterImage() As Byte()
            Get
                Return Me.bBinaryData
            End Get
            Set(value As Byte())
                Me.bBinaryData = value
            End Set
        End Property

        Public ReadOnly Property ParameterDictionary() As Dictionary(Of Integer, IAFParameter)
            Get
                Return dictParameterDictionary
            End Get
        End Property

        ''' <summary>
        ''' Keeps the first parameter seen for each ID. With IDs 5, 7, 5, the dictionary holds the
        ''' first 5 and the 7, while the list still holds all three.
        ''' </summary>
        Private Sub buildParameterDictionary()
            dictParameterDictionary = New Dictionary(Of Integer, IAFParameter)()
            For Each par As IAFParameter In ParameterList
                If Not (dictParameterDictionary.ContainsKey(par.ID)) Then
                    dictParameterDictionary.Add(par.ID, par)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes, in order: the opening ldldafparam tag, the object's own fields, each
        ''' Parameter-type entry of the helper set, the base64 image in CDATA, and then the closing
        ''' tags. As a side effect it also refreshes ParameterImage.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim oStringBuilder As New Text.StringBuilder()

            oStringBuilder.Append(clsXmlHelper.getOpenXmlTag("ldldafparam"))
            Dim bImage() As Byte
            oStringBuilder.Append(clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))
            ' Entries of any other EnumParameterType are skipped.
            For Each oPar As LOGICdriveParameter In Me.oListHelperObj
                If (oPar.ParameterTypEnum = EnumParameterType.Parameter) Then
                    oStringBuilder.Append(oPar.toXML())
                End If
            Next

            ' bImage is passed in empty; the image written out is whatever bImage holds once
            ' ParseDataToAByteArray returns True.
            ReDim bImage(-1)
            If (oListHelperObj.ParseDataToAByteArray(bImage)) Then
                Me.bBinaryData = bImage
                Dim sData As String = Convert.ToBase64String(bImage)
                Dim sTag As String = "parameterImage " & Me.GetImageAttributeString
                oStringBuilder.Append("<" & sTag & ">")
                oStringBuilder.Append(clsXmlHelper.getCDataEncoded(sData))
                oStringBuilder.Append("</parameterImage>")
            Else
                ' On failure the stored image is cleared and the exception ends the call, so the
                ' partly built XML is never returned.
                ReDim Me.bBinaryData(-1)
                Throw New Exception("Binary data not available")
            End If

            oStringBuilder.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsLOGICdriveAFParameterDefinition)))
            oStringBuilder.Append(clsXmlHelper.getClosingTag("ldldafparam"))
            Return oStringBuilder.ToString()
        End Function

        ''' <summary>
        ''' Returns an empty string, so the opening tag is written as "&lt;parameterImage &gt;".
        ''' </summary>
        Private Function GetImageAttributeString() As String
            Return ""
        End Function
    End Class

End Namespace
