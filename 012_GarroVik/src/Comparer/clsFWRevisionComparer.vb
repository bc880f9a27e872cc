' Compares a source firmware revision against one target revision, parameter by parameter, and
' writes the outcome as a differential parameter file. compare builds a fresh comparer collection
' from the two firmware objects and walks every PC parameter group that
' createPCParameterGroupComparer produces. It records each unequal common parameter in its group
' and stores the groups back on the collection. toXML writes the firmware and branding header
' attributes, followed by the collection's own XML. The nested clsDifferentialParameterFile works
' in the other direction: it holds data read from such a file and rebuilds a comparer whose groups
' come from the stored elements instead of from a comparison.
Namespace Comparer
    Public Class clsFWRevisionComparer
        Inherits clsFWRevisionComparerAbstract
        Implements SQLDBXMLStore.ISerializationInterface


        ''' <summary>
        ''' Source side of the comparison. createComparerCollection copies it into Firmware_Src, and
        ''' getDORTERIOAttributeString reads its ID and revisions.
        ''' </summary>
        Private _oSourceFirmwareRev As ObjectData.clsFirmware
        ''' <summary>
        ''' The single target revision. compare(target) overwrites it before comparing, and
        ''' createComparerCollection wraps it in a one-element list.
        ''' </summary>
        Private _oTargetFirmwareRev As ObjectData.clsFirmware

        ''' <summary>
        ''' Written into the file header as Branding. It starts at 255 and is written whether or not
        ''' bDoOverrideBranding is set.
        ''' </summary>
        Private oOverrideBranding As Integer = 255
        Private bDoOverrideBranding As Boolean = False
        ''' <summary>
        ''' True when this comparer was rebuilt from a stored diff file rather than from a live
        ''' comparison; both PSC file name properties then return N/A.
        ''' </summary>
        Private bLoadedDiffFile As Boolean = False
        Private bDesignMode As Boolean = False

        ''' <summary>
        ''' Sets only the session data. Controlbox, source and target stay Nothing until the
        ''' properties or the longer overloads supply them.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ObjectData.ISessionData)
            MyBase.New(oSessionData)
        End Sub
        ''' <summary>
        ''' Source-only overload. The target stays Nothing until TargetFirmware or compare(target)
        ''' supplies it.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ObjectData.ISessionData, ByVal oControlbox As ObjectData.clsControlbox, ByVal oSourceFWRevision As ObjectData.clsFirmware)
            Me.New(oSessionData)
            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
        End Sub
        Public Sub New(ByVal oSessionData As ObjectData.ISessionData, ByVal oControlbox As ObjectData.clsControlbox, ByVal oSourceFWRevision As ObjectData.clsFirmware, ByVal oTargetFWRevision As ObjectData.clsFirmware)
            Me.New(oSessionData)
            _oControlbox = oControlbox
            _oSourceFirmwareRev = oSourceFWRevision
            _oTargetFirmwareRev = oTargetFWRevision
        End Sub

        Public Property SourceFirmware() As ObjectData.clsFirmware
            Get
                Return _oSourceFirmwareRev
            End Get
            Set(ByVal value As ObjectData.clsFirmware)
                _oSourceFirmwareRev = value
            End Set
        End Property
        Public Property TargetFirmware() As ObjectData.clsFirmware
            Get
                Return _oTargetFirmwareRev
            End Get
            Set(ByVal value As ObjectData.clsFirmware)
                _oTargetFirmwareRev = value
            End Set
        End Property
        Public Property DoOverrideBranding() As Boolean
            Get
                Return bDoOverrideBranding
            End Get
            Set(ByVal value As Boolean)
                bDoOverrideBranding = value
            End Set
        End Property
        Public Property OverrideBranding() As Integer
            Get
                Return oOverrideBranding
            End Get
            Set(ByVal value As Integer)
                oOverrideBranding = value
            End Set
        End Property
        Public Property LoadedDiffFile() As Boolean
            Get
                Return bLoadedDiffFile
            End Get
            Set(ByVal value As Boolean)
                bLoadedDiffFile = value
            End Set
        End Property
        Public ReadOnly Property SourcePSCFileName As String
            Get
                ' N/A is returned in three cases: the comparer came from a diff file, the first
                ' parameter set collection has neither path flag, or reading it throws (for
                ' example when SourceFirmware is Nothing).
                Dim strName As String = "N/A"
                If Not LoadedDiffFile Then
                    Try
                        ' Only the first parameter set collection of the firmware is consulted.
                        Dim clsPSC As ObjectData.clsParameterSetCollection = SourceFirmware.ParameterSetCollectionList(0)
                        If clsPSC.HasContainerFilepath Then
                            strName = clsPSC.Filepath.ToString
                        ElseIf clsPSC.HasFilepath Then
                            strName = clsPSC.Filepath.ToString
                        End If
                    Catch ex As Exception
                        strName = "N/A"
                    End Try
                End If
                Return strName
            End Get
        End Property
        Public ReadOnly Property TargetPSCFileName As String
            Get
                ' Mirrors SourcePSCFileName for the target firmware, with the same N/A fallbacks.
                Dim strName As String = "N/A"
                If Not LoadedDiffFile Then
                    Try
                        Dim clsPSC As ObjectData.clsParameterSetCollection = TargetFirmware.ParameterSetCollectionList(0)
                        If clsPSC.HasContainerFilepath Then
                            strName = clsPSC.Filepath.ToString
                        ElseIf clsPSC.HasFilepath Then
                            strName = clsPSC.Filepath.ToString
                        End If
                    Catch ex As Exception
                        strName = "N/A"
                    End Try
                End If
                Return strName
            End Get
        End Property

        ''' <summary>
        ''' Replaces the inherited oComparerCollection with a new one on every call, so the groups
        ''' from any earlier compare are dropped. A missing source or target leaves that side of the
        ''' collection unset.
        ''' </summary>
        Private Function createComparerCollection() As clsComparerCollection
            oComparerCollection = New clsComparerCollection(SessionData)
            If SourceFirmware IsNot Nothing Then
                oComparerCollection.Firmware_Src = SourceFirmware
            End If
            If TargetFirmware IsNot Nothing Then
                ' The collection holds a list of targets; this comparer supplies exactly one.
                oComparerCollection.Firmware_Tgt = New List(Of ObjectData.clsFirmware)(New ObjectData.clsFirmware() {TargetFirmware})
            End If
            Return oComparerCollection
        End Function
        ''' <summary>
        ''' Stores the target on the instance before delegating, so the parameterless compare uses
        ''' it and the new target stays set afterwards.
        ''' </summary>
        Public Overloads Function compare(ByVal oTargetFirmwareRev As ObjectData.clsFirmware) As Boolean
            _oTargetFirmwareRev = oTargetFirmwareRev
            Return compare()
        End Function
        ''' <summary>
        ''' Returns True only when no checked parameter differs, so it also returns True when there
        ''' are no groups or no common parameters. It does not stop at the first difference; every
        ''' difference is collected in its group.
        ''' </summary>
        Public Overloads Overrides Function compare() As Boolean
            Dim bReturn As Boolean = True
            oComparerCollection = createComparerCollection()
            oComparerCollection.initComparerCollectionForCompare()
            'Compare the collections
            lstComparerPCGroups = New List(Of clsComparerGroup)
            lstComparerPCGroups = createPCParameterGroupComparer(oComparerCollection, Nothing)

            For Each PCGroup As clsComparerGroup In lstComparerPCGroups
                For Each clsPCParameterCommon As ObjectData.clsPCParamCommon In PCGroup.PCGroup.PCParameterList
                    ' Parameters missing from the collection's common-parameter table are skipped
                    ' and can never make the result False.
                    If oComparerCollection.isPCCommonInPCCommonHT(clsPCParameterCommon) Then

                        ' Each parameter starts from Equal with empty value lists. Whatever
                        ' comparePCValues leaves in them is what gets recorded for a difference.
                        Dim oEnumComparerResult As enComparerResult = enComparerResult.Equal
                        Dim lstSourceValueCollection As New List(Of ObjectData.clsFirmwareParameterGeneric)
                        Dim lstTargetValueCollection As New List(Of ObjectData.clsFirmwareParameterGeneric)

                        Dim lstTgtComparerCollectionElement As New List(Of clsComparerCollectionElement)
                        ' Only the first target element list is compared, which matches the single
                        ' target set in createComparerCollection. With no target elements, an
                        ' empty list is passed instead of indexing out of range.
                        If oComparerCollection.ComparerCollectionElementList_Tgt.Count > 0 Then
                            lstTgtComparerCollectionElement = oComparerCollection.ComparerCollectionElementList_Tgt(0)
                        End If

                        If Not comparePCValues(clsPCParameterCommon, oComparerCollection.ComparerCollectionElementList_Src, lstTgtComparerCollectionElement, lstSourceValueCollection, lstTargetValueCollection, oEnumComparerResult) Then
                            'The values are unequal
                            bReturn = False
                            PCGroup.addDiffPCParameterCommon(clsPCParameterCommon, lstSourceValueCollection, lstTargetValueCollection, oEnumComparerResult)
                            ' The hidden flag is raised when a differing parameter is not visible
                            ' to the current security role, unless that parameter sets
                            ' IgnoreHiddenCompare. The flag lives on the collection created for
                            ' this call.
                            If Not clsPCParameterCommon.IgnoreHiddenCompare AndAlso Not oComparerCollection.isParameterVisible4CurrentSecurityRole(clsPCParameterCommon) Then
                                oComparerCollection.LastCompareResultWithinHiddenParameter = True
                            End If

                        End If
                    End If
                Next
            Next
            ' Stores every group on the collection, including groups with no differences, so later
            ' serialisation reads them from there.
            oComparerCollection.ComparerPCGroupsList = lstComparerPCGroups
            Return bReturn
        End Function


        <System.ComponentModel.Browsable(False)> _
        Protected ReadOnly Property DesignMode() As Boolean
            Get
                Return bDesignMode
            End Get
        End Property
        ''' <summary>
        ''' Writes an lddiff element that wraps the DifferentialParameterFile element carrying the
        ''' header attributes, followed by the collection's XML. The attribute element is closed
        ''' before the collection content is appended, so the collection's XML sits beside it, not
        ''' inside it.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim stbContent As String = String.Empty
            Dim stbElements As String = String.Empty
            stbElements &= SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("DifferentialParameterFile", getDORTERIOAttributeString())
            stbElements &= SQLDBXMLStore.clsXmlHelper.getClosingTag("DifferentialParameterFile")
            stbElements = stbElements & ComparerCollection.toXML()
            stbContent = stbContent & SQLDBXMLStore.clsXmlHelper.getOpenXmlTag("lddiff") & stbElements & SQLDBXMLStore.clsXmlHelper.getClosingTag("lddiff")
            Return stbContent
        End Function
        Private Function getDORTERIOAttributeString() As String
            ' The string starts with a space and each attribute is followed by one. With no
            ' controlbox or firmware and default branding, the result is ' FILEVERSION="1.0.0"
            ' Override_Branding="False" Branding="255" '.
            Dim strAttributes As String = " "
            strAttributes &= "FILEVERSION=""1.0.0"" "
            ' Controlbox and firmware attributes are left out entirely when the object is Nothing.
            ' The version and both branding attributes are always written.
            If Me.Controlbox IsNot Nothing Then
                strAttributes &= "FK_ControlboxID=""" & Me.Controlbox.ID.ToString & """ "
                strAttributes &= "ControlboxType=""" & Me.Controlbox.DeviceType.ToString & """ "
            End If
            If SourceFirmware IsNot Nothing Then
                strAttributes &= "FK_FirmwareID_Source=""" & SourceFirmware.ID.ToString & """ "
                strAttributes &= "Revision_Source=""" & SourceFirmware.ShortFWRevision.ToString & """ "
                strAttributes &= "ConfigRevision_Source=""" & SourceFirmware.ConfigRevision.ToString & """ "
            End If
            If TargetFirmware IsNot Nothing Then
                strAttributes &= "FK_FirmwareID_Target=""" & TargetFirmware.ID.ToString & """ "
                strAttributes &= "Revision_Target=""" & TargetFirmware.ShortFWRevision.ToString & """ "
                strAttributes &= "ConfigRevision_Target=""" & TargetFirmware.ConfigRevision.ToString & """ "
            End If
            strAttributes &= "Override_Branding=""" & DoOverrideBranding.ToString & """ "
            strAttributes &= "Branding=""" & OverrideBranding.ToString & """ "
            Return strAttributes
        End Function

        ''' <summary>
        ''' Holds what was read from a differential parameter file and turns it back into a comparer
        ''' through createFWRevisionComparer, without running a comparison.
        ''' </summary>
        Public Class clsDifferentialParameterFile
            Public Sub New(ByVal oSessionData As ObjectData.ISessionData)
                ' Starts at C_VERSION, the same 1.0.0 string that getDORTERIOAttributeString
                ' writes as FILEVERSION.
                Me.FileVersion = New Version(C_VERSION)
                Me.SessionData = oSessionData
            End Sub

            Protected Property SessionData() As ObjectData.ISessionData
            Public Property FileVersion As Version
            Dim oSourceFW As ObjectData.clsFirmware
            Dim oTargetFW As ObjectData.clsFirmware
            Dim oCB As ObjectData.clsControlbox

            Public Const C_VERSION As String = "1.0.0"

            Public Property Controlbox() As ObjectData.clsControlbox
                Get
                    Return oCB
                End Get
                Set(ByVal value As ObjectData.clsControlbox)
                    oCB = value
                End Set
            End Property
            Public Property SourceFW() As ObjectData.clsFirmware
                Get
                    Return oSourceFW
                End Get
                Set(ByVal value As ObjectData.clsFirmware)
                    oSourceFW = value
                End Set
            End Property
            Public Property TargetFW() As ObjectData.clsFirmware
                Get
                    Return oTargetFW
                End Get
                Set(ByVal value As ObjectData.clsFirmware)
                    oTargetFW = value
                End Set
            End Property
            Private bDoOverrideBranding As Boolean = False
            Public Property DoOverrideBranding() As Boolean
                Get
                    Return bDoOverrideBranding
                End Get
                Set(ByVal value As Boolean)
                    bDoOverrideBranding = value
                End Set
            End Property
            Private oOverrideBranding As Integer = 255
            Public Property OverrideBranding() As Integer
                Get
                    Return oOverrideBranding
                End Get
                Set(ByVal value As Integer)
                    oOverrideBranding = value
                End Set
            End Property
            Private lstComparerElementCollection As New List(Of clsComparerElement)
            Public Property ComparerElementCollection() As List(Of clsComparerElement)
                Get
                    Return lstComparerElementCollection
                End Get
                Set(ByVal value As List(Of clsComparerElement))
                    lstComparerElementCollection = value
                End Set
            End Property
            Private lstConversion As New List(Of Converter.clsConversionFormula)
            Public ReadOnly Property HasConversionFormula() As Boolean
                Get
                    Return ConversionFormula.Count > 0
                End Get
            End Property
            ''' <summary>
            ''' The getter returns the stored list itself. The setter stores a new list sorted by
            ''' each formula's Order, so later changes to the caller's own list are not seen;
            ''' passing Nothing makes the query throw.
            ''' </summary>
            Public Property ConversionFormula() As List(Of Converter.clsConversionFormula)
                Get
                    Return lstConversion
                End Get
                Set(ByVal value As List(Of Converter.clsConversionFormula))
                    lstConversion = (From item As Converter.clsConversionFormula In value Order By item.Order).ToList
                End Set
            End Property
            ''' <summary>
            ''' Empty array by default, so createFWRevisionComparer never passes Nothing as the
            ''' headers.
            ''' </summary>
            Private starHeaderElements As clsHeader() = New clsHeader() {}
            Public Property HeaderElements() As clsHeader()
                Get
                    Return starHeaderElements
                End Get
                Set(ByVal value As clsHeader())
                    starHeaderElements = value
                End Set
            End Property
            Private bLoadedDiffFile As Boolean = False
            Public Property LoadedDiffFile() As Boolean
                Get
                    Return bLoadedDiffFile
                End Get
                Set(ByVal value As Boolean)
                    bLoadedDiffFile = value
                End Set
            End Property
            ''' <summary>
            ''' Builds a comparer from the stored file data. The comparer collection is created and
            ''' filled from the headers, the conversion formulas and branding are copied over, and
            ''' the comparer is marked as loaded so its PSC file names read N/A. Calling compare on
            ''' the result later would replace this collection with a freshly built one.
            ''' </summary>
            Public Function createFWRevisionComparer() As clsFWRevisionComparer
                Dim oFWRevisionComparer As New clsFWRevisionComparer(SessionData, Me.oCB, Me.oSourceFW, Me.oTargetFW)
                'create comparer element collection for target
                oFWRevisionComparer.createComparerCollection.createNewEDGV_FromLPDDiffFile(True, True, False, True, Me.starHeaderElements, -1, 0)
                oFWRevisionComparer.ComparerCollection.ConversionFormula = Me.lstConversion
                oFWRevisionComparer.OverrideBranding = OverrideBranding
                oFWRevisionComparer.DoOverrideBranding = DoOverrideBranding
                oFWRevisionComparer.LoadedDiffFile = True

                ' Groups the stored elements by PCGroupName, creating a group at the first
                ' occurrence of each name; elements named A, B, A give two groups, with A holding
                ' two elements. A Nothing group name throws from the dictionary.
                Dim htGroupNameToPCGroupComparer As New Dictionary(Of String, clsComparerGroup)
                For Each ce As clsComparerElement In Me.ComparerElementCollection
                    If Not htGroupNameToPCGroupComparer.ContainsKey(ce.PCGroupName) Then
                        'create a new PC Group Comparer
                        Dim pcgc As New clsComparerGroup With {.PCGroupName = ce.PCGroupName}
                        pcgc.addDiffPCParameterCommon(ce)
                        htGroupNameToPCGroupComparer.Add(pcgc.PCGroupName, pcgc)
                    Else
                        htGroupNameToPCGroupComparer(ce.PCGroupName).addDiffPCParameterCommon(ce)
                    End If
                Next

                Dim lstPCGroupComparer As New List(Of clsComparerGroup)
                lstPCGroupComparer.AddRange(htGroupNameToPCGroupComparer.Values)
                'add comparer pc groups for target
                oFWRevisionComparer.ComparerCollection.ComparerPCGroupsList = lstPCGroupComparer
                Return oFWRevisionComparer
            End Function

        End Class
    End Class

End Namespace
