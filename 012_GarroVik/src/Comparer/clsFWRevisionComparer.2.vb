' Compares the parameters of a source firmware revision with one target revision, writes the
' result as a differential parameter file, and rebuilds such a comparer from a file that has been
' read back. doCompare builds a clsComparerCollection from the two firmware objects and groups the
' PC parameters. It records every parameter whose values differ into its group, then hands the
' groups to the collection. toXML writes header attributes (controlbox, both revisions, branding
' override) followed by the collection's own XML. The nested clsDifferentialParameterFile carries
' the same header values plus stored comparer elements and conversion formulas, and
' createFWRevisionComparer turns them into a comparer marked LoadedDiffFile whose groups come from
' the file instead of a fresh compare.
Imports System.Xml.Serialization
Imports Garrovik.ObjectData
Imports Garrovik.SQLDBXMLStore

Namespace Comparer
    Public Class clsFWRevisionComparer
        Inherits clsFWRevisionComparerAbstract
        Implements ISerializationInterface


        ''' <summary>
        ''' Source and target revisions used by doCompare. Either may be Nothing:
        ''' createComparerCollection then leaves that side of the collection unset, and
        ''' getDORTERIOAttributeString omits its attributes.
        ''' </summary>
        Private _oSourceFirmwareRev As clsFirmware
        Private _oTargetFirmwareRev As clsFirmware
        ''' <summary>
        ''' Value written to the Branding attribute. It starts at 255 and is written even when
        ''' bDoOverrideBranding is False.
        ''' </summary>
        Private oOverrideBranding As Integer = 255
        Private bDoOverrideBranding As Boolean = False

        ''' <summary>
        ''' True when this comparer was rebuilt by createFWRevisionComparer from stored diff data.
        ''' The PSC file name properties then report N/A instead of reading the firmware.
        ''' </summary>
        Private bLoadedDiffFile As Boolean = False
        Private bDesignMode As Boolean = False

        Public Sub New(ByVal oSessionData As ISessionData)
            MyBase.New(oSessionData)
            'Nothing to do
        End Sub

        ''' <summary>
        ''' The constructors only store the controlbox and firmware; no comparison runs until
        ''' doCompare is called.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal oControlbox As clsControlbox, ByVal oSourceFWRevision As clsFirmware)
            Me.New(oSessionData)

            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
        End Sub

        Public Sub New(ByVal oSessionData As ISessionData, ByVal oControlbox As clsControlbox, ByVal oSourceFWRevision As clsFirmware, ByVal oTargetFWRevision As clsFirmware)
            Me.New(oSessionData)

            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
            _oTargetFirmwareRev = oTargetFWRevision
        End Sub

        Public Property SourceFirmware() As clsFirmware
            Get
                Return Me._oSourceFirmwareRev
            End Get
            Set(ByVal Value As clsFirmware)
                Me._oSourceFirmwareRev = Value
            End Set
        End Property

        Public Property TargetFirmware() As clsFirmware
            Get
                Return Me._oTargetFirmwareRev
            End Get
            Set(ByVal Value As clsFirmware)
                Me._oTargetFirmwareRev = Value
            End Set
        End Property

        Public Property DoOverrideBranding() As Boolean
            Get
                Return Me.bDoOverrideBranding
            End Get
            Set(ByVal Value As Boolean)
                Me.bDoOverrideBranding = Value
            End Set
        End Property

        Public Property OverrideBranding() As Integer
            Get
                Return Me.oOverrideBranding
            End Get
            Set(ByVal Value As Integer)
                Me.oOverrideBranding = Value
            End Set
        End Property

        Public Property LoadedDiffFile() As Boolean
            Get
                Return bLoadedDiffFile
            End Get
            Set(ByVal Value As Boolean)
                bLoadedDiffFile = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the file path of the source firmware's first parameter set collection, or N/A
        ''' when the comparer was loaded from a diff file. Whether HasContainerFilepath or
        ''' HasFilepath is set, the same Filepath is returned; with neither flag it stays N/A. An
        ''' exception, for example from a Nothing SourceFirmware or an empty list, is caught and
        ''' also yields N/A.
        ''' </summary>
        Public ReadOnly Property SourcePSCFileName() As String
            Get
                Dim strPSCFilePath = "N/A"

                If LoadedDiffFile = False Then
                    Try
                        Dim oPSC As clsParameterSetCollection = SourceFirmware.ParameterSetCollectionList.Item(0)
                        If oPSC.HasContainerFilepath Then
                            strPSCFilePath = oPSC.Filepath.ToString
                        ElseIf oPSC.HasFilepath Then
                            strPSCFilePath = oPSC.Filepath.ToString
                        End If
                    Catch ex As Exception
                        strPSCFilePath = "N/A"
                    End Try
                End If

                Return strPSCFilePath
            End Get
        End Property

        ''' <summary>
        ''' Same lookup as SourcePSCFileName, applied to TargetFirmware.
        ''' </summary>
        Public ReadOnly Property TargetPSCFileName() As String
            Get
                Dim strPSCFilePath = "N/A"

                If LoadedDiffFile = False Then
                    Try
                        Dim oPSC As clsParameterSetCollection = TargetFirmware.ParameterSetCollectionList.Item(0)
                        If oPSC.HasContainerFilepath Then
                            strPSCFilePath = oPSC.Filepath.ToString
                        ElseIf oPSC.HasFilepath Then
                            strPSCFilePath = oPSC.Filepath.ToString
                        End If
                    Catch ex As Exception
                        strPSCFilePath = "N/A"
                    End Try
                End If
                Return strPSCFilePath
            End Get
        End Property

        ''' <summary>
        ''' Creates a fresh collection, stores it in the inherited oComparerCollection field as well
        ''' as returning it, and wires in only the firmware that are set. The target is wrapped in a
        ''' one-element list, so the target side holds just this comparer's TargetFirmware.
        ''' </summary>
        Private Function createComparerCollection() As clsComparerCollection
            oComparerCollection = New clsComparerCollection(SessionData)
            If (Not SourceFirmware Is Nothing) Then
                oComparerCollection.Firmware_Src = SourceFirmware
            End If
            If (Not TargetFirmware Is Nothing) Then
                oComparerCollection.Firmware_Tgt = New List(Of clsFirmware) From {TargetFirmware}
            End If
            Return oComparerCollection

        End Function

        ''' <summary>
        ''' Replaces the target revision, then runs the full compare. The new target stays set for
        ''' later calls and for toXML.
        ''' </summary>
        Public Overloads Function doCompare(ByVal oTargetFirmwareRev As clsFirmware) As Boolean
            _oTargetFirmwareRev = oTargetFirmwareRev
            Return Me.doCompare()
        End Function

        ''' <summary>
        ''' Returns True only when no compared parameter differs. The loop keeps going after the
        ''' first difference so that every difference is collected. Each call rebuilds the
        ''' collection from the current SourceFirmware and TargetFirmware, discarding earlier
        ''' groups.
        ''' </summary>
        Public Overloads Overrides Function doCompare() As Boolean
            Dim bReturn As Boolean = True

            oComparerCollection = createComparerCollection()
            oComparerCollection.initComparerCollectionForCompare()

            lstComparerPCGroups = New List(Of clsComparerGroup)
            lstComparerPCGroups = createPCParameterGroupComparer(oComparerCollection, Nothing)

            For Each eComparerPCGroup As clsComparerGroup In lstComparerPCGroups
                For Each oDiffPCPrameterCommon In eComparerPCGroup.PCGroup.PCParameterList
                    'Fix für unzulässige Parameter
                    If oComparerCollection.isPCCommonInPCCommonHT(oDiffPCPrameterCommon) Then

                        ' The outcome starts as Equal. It is handed to doComparePCValues with the
                        ' two value lists, and on a difference all three are stored with the
                        ' parameter in its group.
                        Dim oCompareResult As enComparerResult = enComparerResult.Equal

                        Dim oSrcComparerElementValue As New List(Of clsFirmwareParameterGeneric)
                        Dim oTgtComparerElementValue As New List(Of clsFirmwareParameterGeneric)
                        Dim oComparerCollectionElementList_Tgt As New List(Of clsComparerCollectionElement)


                        ' Only the first entry of the collection's target element lists is
                        ' compared; when there is none, the empty list declared above is passed
                        ' instead.
                        If oComparerCollection.ComparerCollectionElementList_Tgt.Count > 0 Then
                            oComparerCollectionElementList_Tgt = oComparerCollection.ComparerCollectionElementList_Tgt.Item(0)
                        End If

                        If doComparePCValues(oDiffPCPrameterCommon, oComparerCollection.ComparerCollectionElementList_Src, oComparerCollectionElementList_Tgt, oSrcComparerElementValue, oTgtComparerElementValue, oCompareResult) = False Then
                            bReturn = False
                            eComparerPCGroup.addDiffPCParameterCommon(oDiffPCPrameterCommon, oSrcComparerElementValue, oTgtComparerElementValue, oCompareResult)
                            ' A difference on a parameter the current security role cannot see
                            ' flags the whole result as containing hidden differences, unless the
                            ' parameter opts out through IgnoreHiddenCompare.
                            If oDiffPCPrameterCommon.IgnoreHiddenCompare = False AndAlso _
                             oComparerCollection.isParameterVisible4CurrentSecurityRole(oDiffPCPrameterCommon) = False Then
                                oComparerCollection.LastCompareResultWithinHiddenParameter = True
                            End If
                        End If
                    End If
                Next

            Next 'Alle ComparerPCGroups

            ' The groups are assigned to the collection only after the loop, so they already hold
            ' every recorded difference.
            oComparerCollection.ComparerPCGroupsList = lstComparerPCGroups


            Return bReturn

        End Function

        <System.ComponentModel.Browsable(False)> _
        Protected ReadOnly Property DesignMode() As Boolean
            Get
                Return Me.bDesignMode
            End Get
        End Property

        ''' <summary>
        ''' Produces an lddiff root holding an empty DifferentialParameterFile element, whose
        ''' attributes carry the header, followed by the collection's XML as its sibling.
        ''' ComparerCollection must already be filled, by doCompare or createFWRevisionComparer,
        ''' before this runs.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim strBuffer As String = String.Empty
            Dim strBufferDiffFile As String = String.Empty

            'Diff File
            strBufferDiffFile &= clsXmlHelper.getOpenXmlTag("DifferentialParameterFile", getDORTERIOAttributeString())
            strBufferDiffFile &= clsXmlHelper.getClosingTag("DifferentialParameterFile")

            strBufferDiffFile &= ComparerCollection.toXML

            strBuffer &= clsXmlHelper.getOpenXmlTag("lddiff")
            strBuffer &= strBufferDiffFile
            strBuffer &= clsXmlHelper.getClosingTag("lddiff")

            Return strBuffer
        End Function

        ''' <summary>
        ''' Builds the attribute text for the DifferentialParameterFile tag. It starts with a space
        ''' so it can follow the tag name, and every attribute ends with one. Controlbox and
        ''' firmware attributes appear only for objects that are set, while the branding pair is
        ''' always written. With no controlbox or firmware and default branding, the result is "
        ''' FILEVERSION="1.0.0" Override_Branding="False" Branding="255" ".
        ''' </summary>
        Private Function getDORTERIOAttributeString() As String
            Dim strBuffer As String = " "

            'FileVersion
            strBuffer &= "FILEVERSION=""1.0.0"" "

            If (Me.Controlbox IsNot Nothing) Then
                strBuffer &= "FK_ControlboxID=""" & Me.Controlbox.ID.ToString & """ "
                strBuffer &= "ControlboxType=""" & Me.Controlbox.DeviceType.ToString & """ "
            End If
            If (Me.SourceFirmware IsNot Nothing) Then
                strBuffer &= "FK_FirmwareID_Source=""" & Me.SourceFirmware.ID.ToString & """ "
                strBuffer &= "Revision_Source=""" & Me.SourceFirmware.ShortFWRevision.ToString & """ "
                strBuffer &= "ConfigRevision_Source=""" & Me.SourceFirmware.ConfigRevision.ToString & """ "
            End If
            If (Not Me.TargetFirmware Is Nothing) Then
                strBuffer &= "FK_FirmwareID_Target=""" & Me.TargetFirmware.ID.ToString & """ "
                strBuffer &= "Revision_Target=""" & Me.TargetFirmware.ShortFWRevision.ToString & """ "
                strBuffer &= "ConfigRevision_Target=""" & Me.TargetFirmware.ConfigRevision.ToString & """ "
            End If
            strBuffer &= "Override_Branding=""" & Me.DoOverrideBranding.ToString & """ "
            strBuffer &= "Branding=""" & Me.OverrideBranding.ToString & """ "

            Return strBuffer
        End Function

        ''' <summary>
        ''' Holds the contents of a stored diff file (header values, individual comparer elements
        ''' and conversion formulas) and rebuilds a clsFWRevisionComparer from them.
        ''' </summary>
        Public Class clsDifferentialParameterFile


            Private oSourceFW As clsFirmware
            Private oTargetFW As clsFirmware
            Private oCB As clsControlbox
            Private oOverrideBranding As Integer = 255
            Private bDoOverrideBranding As Boolean = False
            Private bLoadedDiffFile As Boolean = False

            ''' <summary>
            ''' Header elements start as an empty array rather than Nothing, so
            ''' createFWRevisionComparer always passes an array.
            ''' </summary>
            Private starHeaderElements As clsHeader() = New clsHeader() {}
            Private lstComparerElementCollection As New List(Of clsComparerElement)
            Private lstConversion As New List(Of Garrovik.Converter.clsConversionFormula)

            ''' <summary>
            ''' Matches the FILEVERSION attribute written by getDORTERIOAttributeString.
            ''' </summary>
            Public Const C_VERSION As String = "1.0.0"

            ''' <summary>
            ''' FileVersion is parsed from C_VERSION, giving major 1, minor 0, build 0.
            ''' </summary>
            Public Sub New(ByVal oSessionData As ISessionData)
                Me.FileVersion = New Version(C_VERSION)
                Me.SessionData = oSessionData
            End Sub


            Protected Property SessionData As ISessionData


            Public Property FileVersion As Version

            Public Property Controlbox() As clsControlbox
                Get
                    Return oCB
                End Get
                Set(ByVal Value As clsControlbox)
                    oCB = Value
                End Set
            End Property

            Public Property SourceFW() As clsFirmware
                Get
                    Return oSourceFW
                End Get
                Set(ByVal Value As clsFirmware)
                    oSourceFW = Value
                End Set
            End Property

            Public Property TargetFW() As clsFirmware
                Get
                    Return oTargetFW
                End Get
                Set(ByVal Value As clsFirmware)
                    oTargetFW = Value
                End Set
            End Property

            Public Property DoOverrideBranding() As Boolean
                Get
                    Return Me.bDoOverrideBranding
                End Get
                Set(ByVal Value As Boolean)
                    Me.bDoOverrideBranding = Value
                End Set
            End Property

            Public Property OverrideBranding() As Integer
                Get
                    Return Me.oOverrideBranding
                End Get
                Set(ByVal Value As Integer)
                    Me.oOverrideBranding = Value
                End Set
            End Property

            Public Property ComparerElementCollection() As List(Of clsComparerElement)
                Get
                    Return lstComparerElementCollection
                End Get
                Set(ByVal Value As List(Of clsComparerElement))
                    lstComparerElementCollection = Value
                End Set
            End Property

            Public ReadOnly Property HasConversionFormula() As Boolean
                Get
                    Return ConversionFormula.Count > 0
                End Get
            End Property

            ''' <summary>
            ''' The setter stores a new list sorted ascending by Order: orders 3, 1, 2 become 1, 2,
            ''' 3, and equal orders keep their input order because OrderBy is stable. Passing
            ''' Nothing makes OrderBy throw, so HasConversionFormula never reads Nothing through
            ''' this path. The getter returns the stored list itself, so items added through it are
            ''' not re-sorted.
            ''' </summary>
            Public Property ConversionFormula As List(Of Converter.clsConversionFormula)
                Get
                    Return lstConversion
                End Get
                Set(value As List(Of Converter.clsConversionFormula))
                    Me.lstConversion = value.OrderBy(Of Integer)(Function(li As Converter.clsConversionFormula)
                                                                     Return li.Order
                                                                 End Function).ToList
                End Set
            End Property

            Public Property HeaderElements() As clsHeader()
                Get
                    Return starHeaderElements
                End Get
                Set(ByVal Value As clsHeader())
                    starHeaderElements = Value
                End Set
            End Property

            Public Property LoadedDiffFile() As Boolean
                Get
                    Return bLoadedDiffFile
                End Get
                Set(ByVal Value As Boolean)
                    bLoadedDiffFile = Value
                End Set
            End Property

            ''' <summary>
            ''' Recreates a comparer in loaded state without running doCompare. The comparer is
            ''' built from the stored controlbox and firmware, and its collection comes from
            ''' createComparerCollection and is then filled from the header elements. Conversion
            ''' formulas and branding values are copied across.
            ''' </summary>
            Public Function createFWRevisionComparer() As clsFWRevisionComparer
                Dim oFWRevisionComparer As New clsFWRevisionComparer(SessionData, oCB, oSourceFW, oTargetFW)

                oFWRevisionComparer.createComparerCollection().createNewEDGV_FromLPDDiffFile(True, True, False, True, starHeaderElements, -1, 0)

                oFWRevisionComparer.ComparerCollection.ConversionFormula = lstConversion
                oFWRevisionComparer.OverrideBranding = OverrideBranding
                oFWRevisionComparer.DoOverrideBranding = DoOverrideBranding
                ' Being marked loaded makes SourcePSCFileName and TargetPSCFileName answer N/A.
                oFWRevisionComparer.LoadedDiffFile = True

                ' Groups the stored elements by PCGroupName. The first element with a name creates
                ' its group and later ones are appended, so elements keep their stored order
                ' within a group; duplicates are not filtered.
                Dim hshComparerPCGroups As New Dictionary(Of String, clsComparerGroup)
                For Each oComparerElement In ComparerElementCollection
                    If hshComparerPCGroups.ContainsKey(oComparerElement.PCGroupName) = False Then
                        Dim oDiffPCGroup As New clsComparerGroup
                        oDiffPCGroup.PCGroupName = oComparerElement.PCGroupName
                        oDiffPCGroup.addDiffPCParameterCommon(
                            oComparerElement
                        )
                        hshComparerPCGroups.Add(oDiffPCGroup.PCGroupName, oDiffPCGroup)
                    Else
                        hshComparerPCGroups.Item(oComparerElement.PCGroupName).addDiffPCParameterCommon(
                        oComparerElement
                        )
                    End If
                Next


                ' Groups appear in the dictionary's enumeration order and replace any group list
                ' the collection held before.
                Dim lstComparerPCGroups As New List(Of clsComparerGroup)
                lstComparerPCGroups.AddRange(hshComparerPCGroups.Values)
                oFWRevisionComparer.ComparerCollection.ComparerPCGroupsList = lstComparerPCGroups

                Return oFWRevisionComparer
            End Function


        End Class


    End Class
End Namespace
