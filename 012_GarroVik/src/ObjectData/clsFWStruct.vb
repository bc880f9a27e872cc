' Holds one firmware struct row (name, bit count, signedness, owning firmware), with its
' properties mapped by attributes to FirmwareStruct columns. The object can also stand for a set
' of numbered builds of itself. Every property reads and writes through the field o, which starts
' as Me. setActiveBaseObject or setActiveBaseObjectLastBuildNr repoints o to a build held by the
' list helper, so from then on the same accessors work on that build. The build list must be
' filled through addBuildToSL or setBuildsList before a build can be selected or toXML is called.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.FirmwareStruct)> _
Public Class clsFWStruct
    Implements IBuildNr, SQLDBXMLStore.ISerializationInterface

    ''' <summary>
    ''' Carries the foreign-key descriptor that ties FK_FirmwareID to the ID column of the Firmware
    ''' table.
    ''' </summary>
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFKFirmware As Object

    Private intID As Integer
    Private strStructName As String
    Private chrSigned As Char
    ''' <summary>
    ''' Kept in step with chrSigned by the two Signed properties; only the char property has a
    ''' column descriptor.
    ''' </summary>
    Private oSigned As enSigned
    Private intBitcount As Integer
    Private intFKFirmwareID As Integer

    ''' <summary>
    ''' The build currently selected; o is set to this same object.
    ''' </summary>
    Private oActualBuildObject As clsFWStruct
    Private oBuildNrListHelper As clsBuildListHelper


    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.FirmwareStruct, True)> _
    Public Property ID() As Integer Implements IBuildNr.ID
        Get
            ' Reads through o, so once a build is selected this returns that build's ID, not this
            ' object's.
            Return o.intID
        End Get
        Set(value As Integer)
            o.intID = value
        End Set
    End Property

    <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.FirmwareStruct, True)> _
    Public Property FK_FirmwareID() As Integer
        Get
            Return o.intFKFirmwareID
        End Get
        Set(value As Integer)
            o.intFKFirmwareID = value
        End Set
    End Property

    <clsFieldDescriptor("StructName", GetType(String), "", False, enTableNames.FirmwareStruct, False)> _
    Public Property StructName() As String
        Get
            Return o.strStructName
        End Get
        Set(value As String)
            o.strStructName = value
        End Set
    End Property

    <clsFieldDescriptor("Signed_Number", GetType(Char), "U"c, False, enTableNames.FirmwareStruct, False)> _
    Public Property SignedChr() As Char
        Get
            Return o.chrSigned
        End Get
        Set(value As Char)
            o.chrSigned = value
            ' Each branch returns when SignedEn already matches, which ends the exchange with the
            ' SignedEn setter; without the check the two setters would call each other endlessly.
            ' Example: setting 'x' while SignedEn is SIGNED stores 'x' and sets SignedEn to
            ' NOT_SPECIFIED, and that setter rewrites the char to a space, so the stored char ends
            ' as ' '.
            Select Case value.ToString
                Case "S"
                    If o.SignedEn = enSigned.SIGNED Then Return
                    o.SignedEn = enSigned.SIGNED
                Case "U"
                    If o.SignedEn = enSigned.UNSIGNED Then Return
                    o.SignedEn = enSigned.UNSIGNED
                Case Else
                    If o.SignedEn = enSigned.NOT_SPECIFIED Then Return
                    o.SignedEn = enSigned.NOT_SPECIFIED
            End Select
        End Set
    End Property

    Public Property SignedEn() As enSigned
        Get
            Return o.oSigned
        End Get
        Set(value As enSigned)
            o.oSigned = value
            ' Maps back to 'S', 'U' or a space for any other value; the equality checks stop the
            ' recursion once SignedChr already agrees.
            Select Case value
                Case enSigned.SIGNED
                    If o.SignedChr.ToString = "S" Then Return
                    o.SignedChr = "S"c
                Case enSigned.UNSIGNED
                    If o.SignedChr.ToString = "U" Then Return
                    o.SignedChr = "U"c
                Case Else
                    If o.SignedChr.ToString = " " Then Return
                    o.SignedChr = " "c
            End Select
        End Set
    End Property

    <clsFieldDescriptor("Bitcount", GetType(Integer), 0, False, enTableNames.FirmwareStruct, False)> _
    Public Property Bitcount() As Integer
        Get
            Return o.intBitcount
        End Get
        Set(value As Integer)
            o.intBitcount = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Dim strReturn As String = ""

        ' An ID of -1, the column default, gives just the name; otherwise name, bit count and sign
        ' char, e.g. name "Hdr", 16 bits and 'U' give "Hdr (16/U)".
        If o.intID <> -1 Then
            strReturn = "{0} ({1}/{2})"
        Else
            strReturn = "{0}"
        End If

        Return String.Format(strReturn, o.strStructName, o.intBitcount, o.chrSigned)
    End Function

    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
        Dim objReturn As New Text.StringBuilder

        ' Writes one XML fragment per stored build, in the sorted list's key order, rather than
        ' one for this object; needs a helper created by addBuildToSL or setBuildsList.
        For Each objFWStruct As clsFWStruct In Me.oBuildNrListHelper.getBuildsList.Values
            objReturn.Append(SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(objFWStruct, Nothing, Nothing, Nothing, False, True))
        Next

        Return objReturn.ToString
    End Function

#Region "S - IBuildNr"

    <SQLDBXMLStore.clsFieldDescriptor("BuildNr", GetType(Integer), CInt(0), True, enTableNames.FirmwareStruct, False)> _
    Public Property BuildNr() As Integer Implements IBuildNr.BuildNr
        Get
            Return o.intBuildNr
        End Get
        Set(value As Integer)
            o.intBuildNr = value
        End Set
    End Property
    Private intBuildNr As Integer = 0
    ''' <summary>
    ''' Starts as this instance; every accessor goes through o, so repointing it redirects all reads
    ''' and writes to the selected build.
    ''' </summary>
    Private o As clsFWStruct = Me
    Public Sub addBuildToSL(oObject As IBuildNr) Implements IBuildNr.addBuildToSL
        ' Creates the helper on first use, so the list can be built one entry at a time.
        If IsNothing(Me.oBuildNrListHelper) = True Then Me.oBuildNrListHelper = New clsBuildListHelper
        oBuildNrListHelper.addBuildToSL(oObject)
    End Sub
    Public Sub clearBuildsSL() Implements IBuildNr.clearBuildsSL
        ' Without a helper there are no builds, so clearing or removing does nothing.
        If IsNothing(Me.oBuildNrListHelper) = True Then Return
        oBuildNrListHelper.clearBuildsSL()
    End Sub
    Public Sub removeBuildFromSL(oObject As IBuildNr) Implements IBuildNr.removeBuildFromSL
        If IsNothing(Me.oBuildNrListHelper) = True Then Return
        oBuildNrListHelper.removeBuildFromSL(oObject)
    End Sub
    Public Sub setBuildsList(oSL As SortedList(Of Integer, IBuildNr)) Implements IBuildNr.setBuildsList
        ' Replaces any earlier helper and its entries with one built from the given list.
        Me.oBuildNrListHelper = New clsBuildListHelper
        Me.oBuildNrListHelper.setBuildsList(oSL)
    End Sub
    Private Sub setActiveBaseObject(intBuildNr As Integer) Implements IBuildNr.setActiveBaseObject
        ' The entry must be a clsFWStruct or DirectCast throws; the helper must already exist.
        Me.oActualBuildObject = DirectCast(Me.oBuildNrListHelper.getBuild(intBuildNr), clsFWStruct)
        o = Me.oActualBuildObject
    End Sub

    Public Sub setActiveBaseObjectLastBuildNr() Implements IBuildNr.setActiveBaseObjectLastBuildNr
        Me.oActualBuildObject = DirectCast(Me.oBuildNrListHelper.getLastBuild, clsFWStruct)
        o = Me.oActualBuildObject
    End Sub
    ''' <summary>
    ''' Only reselects the active build; no values are copied.
    ''' </summary>
    Public Sub update(intBuildNr As Integer) Implements IBuildNr.update

        Me.setActiveBaseObject(intBuildNr)

    End Sub

#End Region

End Class
End Namespace
