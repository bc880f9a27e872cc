' Builds and manages a device parameter set: a JSON description in structure version 1.0.0 or
' 1.0.1 is version-checked, deserialized with JavaScriptSerializer and turned into
' LOGIClinkParameter objects plus a flat list of LogicLinkGroups whose numeric IDs encode their
' nesting. Ordinary and ACL parameters are kept in separate lists, merged into liAllParameters and
' indexed by UUID and by group ID, after which CreateTreeNodes hangs groups and parameters under
' one root LOGIClinkTreeNode. Callers then read and write values by UUID as byte arrays, switch
' the active layer, validate selections and derive per-layer access levels from the ACL values.
' GetSaveSet exports the state, SetLoadSet rebuilds the same lists, dictionaries and tree from it,
' and ClearCollection disposes the parameter controls and drops every list.
Imports GarroVik.ObjectData
Imports GarroVik.JSON_Parser

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Text
Imports System.Text.RegularExpressions

Imports GarroVik.Tools.Utilities

''' <summary>
''' Klasser die das Parameter System der LOGIClink realisieren.
''' </summary>
Public Class LOGIClinkParameterCollection

#Region "Eigenschaften"
  Public Delegate Function ConvertToLanguage(sInput As String, sDefault As String) As String
  Public Const ENUM_SPLIT As Char = ";"c
  Public Const ENUM_ENTRY_SPLIT As Char = ":"c
  ''' <summary>
  ''' Used as the ID of the root tree node built in CreateTreeNodes, so it must not match any group
  ''' ID.
  ''' </summary>
  Public Const NODE_ID_GENERAL As Integer = -10
#End Region

#Region "Membervariablen"

  ''' <summary>
  ''' Liste mit allen geladenen Parameietern.
  ''' </summary>
  Private liAllParameters As List(Of LOGIClinkParameter) = Nothing

  ''' <summary>
  ''' Liste mit allen Parameter
  ''' </summary>
  Private liParameters As List(Of LOGIClinkParameter) = Nothing

  ''' <summary>
  ''' Liste mit allen Parameter
  ''' </summary>
  Private liACLParameters As List(Of LOGIClinkParameter) = Nothing
  ''' <summary>
  ''' Liste mit allen Gruppen, in welchen die Parameter liegen.
  ''' </summary>
  Private liGroups As List(Of LogicLinkGroups) = Nothing

  ''' <summary>
  ''' Klassen für die Ausgabe von Tooltips.
  ''' </summary>
  Private oToolTip As ToolTip = Nothing

  ''' <summary>
  ''' Dictionary mit allen Parameter (Schlüssel UUID).
  ''' </summary>
  Private dicAllParameter As Dictionary(Of Integer, LOGIClinkParameter) = Nothing

  ''' <summary>
  ''' Dictionary mit allen Gruppen (Schlüssel = ID). Nur wichtig bei den JSON 1_0_0 
  ''' </summary>
  Private dicGroups As Dictionary(Of Integer, LogicLinkGroups) = Nothing

  ''' <summary>
  ''' Treenode zur Repreäsentation der Parameter zur weiteren Interaktion.
  ''' </summary>
  Private tnParameterTreeNode As LOGIClinkTreeNode = Nothing

  ''' <summary>
  ''' Wert zur Erzeugung des byte[], der an das Gerät zur Parametrisierung 
  ''' geschickt wird. Erst wenn dieser Wert 0xaa entspricht ist die folgende 
  ''' Parameterübergabe zulässig.
  ''' </summary>
  Private iSafe As Integer

  Private eLanguage As SRG.clsCultureSettings.enLanguage
  Private dConvert As ConvertToLanguage
  Private oInternalProductVariant As GarroVik.Communication.enInternalProductVariant
  Private vConfigVersion As Version
  ''' <summary>
  ''' Kept in addition to the lists so the parameters named "User" and "Date" can be reached
  ''' directly; set while building from JSON and again in SetLoadSet.
  ''' </summary>
  Private llpUser As LOGIClinkParameter = Nothing
  Private llpDate As LOGIClinkParameter = Nothing

#End Region

#Region "Properties"

  ''' <summary>
  ''' Gibt die Liste der derzeit aktiven Parameter dar.
  ''' </summary>
  ReadOnly Property Parameters() As List(Of LOGIClinkParameter)
    Get
      ' Returns the live list rather than a copy, so callers see and share later changes. After
      ' JSON parsing it holds the ordinary parameters first and the ACL parameters after them.
      Return liAllParameters
    End Get
  End Property

  ''' <summary>
  ''' Getter für das Flag ob derzeit Parameter dargestellt werden.
  ''' </summary>
  ReadOnly Property CollectionIsEmpty() As Boolean
    Get
      ' True only when all three lists are Nothing, as after construction or ClearCollection;
      ' empty but allocated lists count as not empty.
      Return liParameters Is Nothing AndAlso liACLParameters Is Nothing AndAlso liGroups Is Nothing
    End Get
  End Property

  ReadOnly Property ParameterTreeNode As LOGIClinkTreeNode
    Get
      Return Me.tnParameterTreeNode
    End Get
  End Property

  ReadOnly Property UUID_ACL_List As List(Of Integer)
    Get
      ' A fresh list of UUIDs is built on each call, so changing the returned list does not touch
      ' the ACL parameters.
      Dim liClone As New List(Of Integer)()

      For Each lltp As LOGIClinkParameter In Me.liACLParameters
        liClone.Add(lltp.UUID)
      Next

      Return liClone

    End Get
  End Property

  ReadOnly Property ConfigVersion As Version
    Get
      Return Me.vConfigVersion
    End Get
  End Property

  ReadOnly Property InternalProductvariant As Communication.enInternalProductVariant
    Get
      Return oInternalProductVariant
    End Get
  End Property

#Region "Dictionary Items"

  ReadOnly Property ParameterDictionary As Dictionary(Of Integer, LOGIClinkParameter)
    Get
      Return dicAllParameter
    End Get
  End Property

  ReadOnly Property GroupDictionary As Dictionary(Of Integer, LogicLinkGroups)
    Get
      Return dicGroups
    End Get
  End Property

#End Region


#End Region

#Region "Öffentliche Funktionen"

#Region "Konstruktor"

  ''' <param name="vConfigVersion">Die Version der geladenen Config.</param>
  ''' <param name="oInternalProductVariant">Die ausgewähl Produktvariante im Config Manager.</param>
  ''' <param name="oToolTip">Die für die Darstellung genutzten Tool Tips.</param>
  Public Sub New(ByVal dConvert As ConvertToLanguage, ByVal vConfigVersion As Version, ByVal oInternalProductVariant As Communication.enInternalProductVariant, ByVal oToolTip As ToolTip)

    ' Only stores the arguments; nothing is parsed here, so the collection stays empty until
    ' CreateParameters or SetLoadSet runs.
    Me.dConvert = dConvert
    Me.vConfigVersion = vConfigVersion
    Me.oInternalProductVariant = oInternalProductVariant
    Me.oToolTip = oToolTip

  End Sub

#End Region

  ''' <summary>
  ''' Funktion zum erzeugen der Parametercollection aus einem String.
  ''' </summary>
  ''' <param name="sReceivedString">Der extrahierte String.</param>
  ''' <param name="enActiveLayer">Das (meist) derzeit aktive Layer.</param>
  ''' <returns>0 bei Erfolg, negativ bei nicht gefundener Version.</returns>
  Public Function CreateParameters(ByVal sReceivedString As String, ByVal enActiveLayer As Communication.LOGIClink.EnumParameterLayer) As Integer

    Dim tmpJSONVersion As Version

    ' Returns Nothing unless the text names exactly 1.0.0 or 1.0.1, so unknown versions stop here
    ' with -1 before any deserialization.
    tmpJSONVersion = CheckJSONVersion(sReceivedString)
    If tmpJSONVersion IsNot Nothing Then

      ' Any failure during deserialization or group indexing comes back as a negative value and is
      ' reported as -2.
      If ParseStringToParameter(sReceivedString, tmpJSONVersion) < 0 Then
        Return -2 ' Parameter Parse Error.
      End If

      ' Aktives Parameter Layer setzen.
      ChangeActiveParameterLayer(enActiveLayer)
      ' The tree is built last because it needs liGroups, liParameters, liACLParameters and
      ' vConfigVersion, which the parse step has filled.
      Me.CreateTreeNodes()
      Return 0 ' Es wurden Parameter erzeugt...

    Else
      Return -1 ' JSON Version nicht gefunden
    End If

  End Function

  Public Sub ChangeActiveParameterLayer(ByVal neNewLayer As Communication.LOGIClink.EnumParameterLayer)

    ' passendes Layer für Parameter einstellen.

    For Each llp In Me.liAllParameters
      ' Every parameter, ACL ones included, is switched to the same layer.
      llp.SetNewActiveLayer(neNewLayer)
    Next

  End Sub

  Public Function SetParameterOverID(iID As Integer, ByVal aValue() As Byte) As Integer

    ' Suche Item.
    For Each llp In liAllParameters
      ' Only a selected parameter with this UUID can receive a value; an unselected match is
      ' passed over and ends in -52 if nothing else matches.
      If llp.UUID = iID AndAlso llp.Selected = True Then

        Dim intRetVal As Integer
        Dim bNotSet As Boolean
        ' An empty array clears the value and marks the parameter as not set instead of
        ' converting.
        If aValue.Length = 0 Then
          bNotSet = True
          intRetVal = 0
          llp.Value = ""
        Else
          bNotSet = False
          intRetVal = llp.ConvertAllToString(aValue, False)
        End If

        ' A negative conversion result is returned as is and the not-set flag keeps its previous
        ' state, since that flag is written only below.
        If intRetVal < 0 Then
          ' Abbruch, Fehler.
          Return intRetVal
        End If

        ' Maske setzen.
        llp.ParameterNotSet = bNotSet
        Return 0
      End If
    Next

    ' Kein Item gefunden. -> Fehler.
    Return -52
  End Function


  ''' <summary>
  ''' Funktion zum übertragen des ACL Werts in das Parameter Array.
  ''' </summary>
  ''' <param name="iUUID"></param>
  ''' <returns></returns>
  Public Function SetACLOverID(iUUID As Integer, ByVal aValue() As Byte) As Integer

    ' Searches only the ACL list and ignores the selection state, unlike SetParameterOverID.
    For Each llp As LOGIClinkParameter In Me.liACLParameters

      If llp.UUID = iUUID Then

        Dim iRetVal As Integer
        If aValue.Length = 0 Then
          llp.ParameterNotSet = True
          iRetVal = 0
        Else
          iRetVal = llp.ConvertAllToString(aValue, False)
        End If

        If iRetVal < 0 Then
          ' Abbruch, Fehler.
          Return iRetVal
        End If

        ' Kein Parameter setzen.
        llp.ParameterNotSet = (aValue.Length = 0)
        Return 0

      End If
    Next

    Return -52
  End Function

  ''' <summary>
  ''' Funktion zum übertragen des ACL Werts in das Parameter Array.
  ''' </summary>
  ''' <param name="iUUID"></param>
  ''' <returns></returns>
  Public Function SetDefautlValueOverID(iUUID As Integer, ByVal aValue() As Byte) As Integer


    ' Works like SetParameterOverID but passes True to ConvertAllToString, ignores selection, and
    ' on an empty array only marks the parameter as not set without clearing its value.
    For Each llp As LOGIClinkParameter In Me.liAllParameters

      If llp.UUID = iUUID Then

        Dim intRetVal As Integer
        If aValue.Length = 0 Then
          intRetVal = 0
          llp.ParameterNotSet = True
        Else
          intRetVal = llp.ConvertAllToString(aValue, True)
        End If

        If intRetVal < 0 Then
          ' Abbruch, Fehler.
          Return intRetVal
        End If

        Return 0
      End If
    Next

    ' Kein Item gefunden. -> Fehler.
    Return -52
  End Function

  Public Function SetSelectedOverID(iUUID As Integer, bSelected As Boolean) As Integer

    For Each llp As LOGIClinkParameter In Me.liAllParameters
      If llp.UUID = iUUID Then
        ' Stops at the first parameter with this UUID; -52 means no parameter has it.
        llp.SetSelectedCheckBox(bSelected)
        Return 0
      End If
    Next

    Return -52
  End Function

  Public Sub SetVisibilityOverwrite(ByVal bOverwriteVisibility As Boolean)

    ' Passe die Parameter.
    If liAllParameters IsNot Nothing AndAlso liAllParameters.Count > 0 Then
      ' Each parameter receives the same flag; nothing happens when no parameters are loaded.
      For Each llPara As LOGIClinkParameter In liAllParameters
        llPara.SetOverwriteVisibility(bOverwriteVisibility)
      Next
    End If
  End Sub

  Private Sub SetTreeNodeVisiblityOverride(ByVal lltnParent As LOGIClinkTreeNode, ByVal bOverwriteVisibility As Boolean)

    For Each current As LOGIClinkTreeNode In lltnParent.Nodes
      If current.Nodes.Count > 0 Then
        SetTreeNodeVisiblityOverride(current, bOverwriteVisibility)
      End If
    Next

  End Sub


  ''' <summary>
  ''' Funktion zum auslesen eines Parameters notfalls aus der geladenen Liste.
  ''' </summary>
  ''' <returns></returns>
  Public Function GetParameterOverID(iID As Integer, ByRef aValue() As Byte) As Integer

    ' Starts empty so aValue is left untouched unless a conversion succeeds.
    Dim aTmpValue() As Byte = {}
    For Each llp As LOGIClinkParameter In liAllParameters
      ' A UUID match whose conversion returns zero or less does not end the search; if no later
      ' entry succeeds the result is -15, the lookup error code used by the getters, while the
      ' setters use -52.
      If llp.UUID = iID AndAlso llp.ConvertAllToArray(aTmpValue) > 0 Then
        aValue = aTmpValue
        Return 0
      End If
    Next

    ' Kein Item gefunden. -> Fehler.
    Return -15
  End Function

  Public Function GetParameterNameOverID(iID As Integer, ByRef sName As String) As Integer

    Dim aTmpValue() As Byte = {}
    For Each llp As LOGIClinkParameter In liAllParameters
      ' Returns the name of the first parameter with this UUID; sName is unchanged on -15.
      If llp.UUID = iID Then
        sName = llp.ParameterName
        Return 0
      End If
    Next

    ' Kein Item gefunden. -> Fehler.
    Return -15

  End Function

  Public Function IsACL(iID As Integer, ByRef bIsAcl As Boolean) As Integer

    For Each llp As LOGIClinkParameter In Me.liAllParameters
      If llp.UUID = iID Then

        ' Reports the ACL flag of the first parameter with this UUID; bIsAcl is only written on
        ' success.
        bIsAcl = llp.ACLParameter

        Return 0
      End If
    Next

    ' Kein Item gefunden. -> Fehler.
    Return -15
  End Function

  ''' <summary>
  ''' Funktion zum erzeugen des Sets aus zu Exportierenden Daten.
  ''' </summary>
  ''' <returns></returns>
  Public Function GetSaveSet(ByVal enParameterLayer As Communication.LOGIClink.EnumParameterLayer) As LOGIClinkLLParameterDefinition

    ' The layer written into the set is the one passed in, and the current lists are handed over
    ' together with the config version and product variant.
    Return New LOGIClinkLLParameterDefinition(liAllParameters, liGroups, vConfigVersion, enParameterLayer, InternalProductvariant)

  End Function

  ''' <summary>
  ''' Funktion zum übertragen des Sets, das importiert wurde.
  ''' </summary>
  ''' <param name="oLogicLinkParameterDefinition">Der geladene Set.</param>
  ''' <returns>True bei Erfolg.</returns>
  Public Function SetLoadSet(ByVal oLogicLinkParameterDefinition As LOGIClinkLLParameterDefinition) As Boolean

    ' The lists are replaced, not merged, so a previously loaded set is dropped from these fields
    ' without disposing its controls.
    liAllParameters = oLogicLinkParameterDefinition.Parameters
    ' Dictionary.Add throws if the loaded set contains a UUID twice, and nothing here catches it.
    Me.GenerateDictionary()

    ' Die Parameter alle auf die Oberflächenansicht setzen
    Me.liACLParameters = New List(Of LOGIClinkParameter)
    Me.liParameters = New List(Of LOGIClinkParameter)
    For Each llp As LOGIClinkParameter In Me.liAllParameters
      ' The tool tip object belongs to this collection, so it is handed to each loaded parameter
      ' again.
      llp.ToolTip = Me.oToolTip
      ' The ACL flag decides which of the two lists a parameter lands in, mirroring how the JSON
      ' build separates them.
      If llp.ACLParameter Then
        Me.liACLParameters.Add(llp)
      Else
        Me.liParameters.Add(llp)

        If llp.ParameterName.Equals("User") Then
          llpUser = llp
        ElseIf llp.ParameterName.Equals("Date") Then
          llpDate = llp
        End If

      End If
    Next

    ' Groups must be in place before CreateTreeNodes, which reads liGroups, the two parameter
    ' lists and vConfigVersion for the root label.
    liGroups = oLogicLinkParameterDefinition.Groups
    Me.GenerateGroupDictionary()
    vConfigVersion = oLogicLinkParameterDefinition.ConfigVersion

    CreateTreeNodes()

    For Each llp As LOGIClinkParameter In liAllParameters
      ' The layer stored in the set is applied only after the tree exists.
      llp.SetNewActiveLayer(oLogicLinkParameterDefinition.Parameter_Layer)
    Next

    Return True
  End Function

  ''' <summary>
  ''' Funktion zum entfernen aller Parameter.
  ''' </summary>
  Public Sub ClearCollection()

    ' Komtrollelemente löschen (Ressourcenfreigabe).
    If liAllParameters IsNot Nothing Then
      ' Each parameter's controls are disposed before the list is released so their resources are
      ' freed.
      For Each llp As LOGIClinkParameter In liAllParameters
        llp.DisposeControlls()
      Next

      ' Die Liste und die Tabelle löschen.
      liAllParameters.Clear()
      liAllParameters = Nothing
    End If

    If dicAllParameter IsNot Nothing Then
      dicAllParameter.Clear()
      dicAllParameter = Nothing
    End If

    If liParameters IsNot Nothing Then
      liParameters.Clear()
      liParameters = Nothing
    End If

    If liACLParameters IsNot Nothing Then
      liACLParameters.Clear()
      liACLParameters = Nothing
    End If

    If liGroups IsNot Nothing Then
      liGroups.Clear()
      liGroups = Nothing
    End If

    If dicGroups IsNot Nothing Then
      dicGroups.Clear()
      dicGroups = Nothing
    End If

  End Sub

  ''' <summary>
  ''' Funktion zum aktualisieen der Parametersicht nach eingabe der ACL Werte.
  ''' </summary>
  ''' <returns>0 bei Erfolg. Kein Fehlerfall möglich.</returns>
  Public Function UpdateACLSetting() As Integer

    ' ACL Parameter
    For Each ACLPara As LOGIClinkParameter In Me.liACLParameters

      ' Suche die ACL ID.
      For Each PARA As LOGIClinkParameter In Me.liAllParameters
        ' A parameter takes its access levels from the ACL parameter whose UUID equals its
        ' ACL_UUID; one ACL value can govern many parameters.
        If PARA.ACL_UUID = ACLPara.UUID Then

          ' An empty ACL value is treated as 0, giving every layer level 0.
          Dim strValue As String = IIf(ACLPara.Value = String.Empty, "0", ACLPara.Value)

          ' The value packs three 2-bit fields: bits 0-1 for Service, bits 2-3 for Adjustment,
          ' bits 4-5 for User. For 27 (binary 011011): Service = 27 And 3 = 3, Adjustment = (27 >>
          ' 2) And 3 = 6 And 3 = 2, User = (27 >> 4) And 3 = 1.
          PARA.SetACL(Communication.LOGIClink.EnumParameterLayer.Service, CInt(strValue) And 3)
          PARA.SetACL(Communication.LOGIClink.EnumParameterLayer.Adjustment, (CInt(strValue) >> 2) And 3)
          PARA.SetACL(Communication.LOGIClink.EnumParameterLayer.User, (CInt(strValue) >> 4) And 3)

        End If
      Next

    Next

    ' Fertig
    Return 0

  End Function

  Public Sub SetDefaultValues()

    For Each Para As LOGIClinkParameter In Me.liAllParameters
      ' Every parameter is reset to its default and deselected; it counts as not set exactly when
      ' that default is empty.
      Para.Value = Para.DefaultValue
      Para.Selected = False
      Para.ParameterNotSet = Para.Value.Equals(String.Empty)
    Next

  End Sub


  ''' <summary>
  ''' Funktion zum Suche nach einem leeren selektierten Parameter.
  ''' </summary>
  ''' <param name="sMissingParameterValue">Ausgabeparameter (Sonst Nothing)</param>
  ''' <returns>0 bei Erfolg, sonst -1</returns>
  Public Function CheckForEmptySelectedParameter(ByRef sMissingParameterValue As String, Optional liCheckThisList As List(Of Integer) = Nothing) As Integer

    Dim sbFailure As New StringBuilder()
    Dim iRetVal As Integer = 0

    For Each Para As LOGIClinkParameter In Me.liAllParameters
      ' Without a filter list every parameter is checked; with one, only parameters whose UUID is
      ' in it.
      If liCheckThisList Is Nothing OrElse liCheckThisList IsNot Nothing AndAlso liCheckThisList.Contains(Para.UUID) Then

        ' Selektiert aber noch leer?
        If Para.Selected AndAlso Para.Value.Equals(String.Empty) OrElse (Para.ParameterNotSet) AndAlso (Para.DefaultValue <> String.Empty) Then

          ' A parameter is appended once for each matching type flag, so one with several flags
          ' set appears several times; strings with MinLength 0 are allowed to stay empty and are
          ' not reported.
          If Para.UseAsByteArray Then
            sbFailure.AppendLine(Para.ParameterName)
            iRetVal = -1
          End If
          If Para.UseAsString AndAlso Para.MinLength <> 0 Then
            sbFailure.AppendLine(Para.ParameterName)
            iRetVal = -1
          End If
          If Para.UseEnum Then
            sbFailure.AppendLine(Para.ParameterName)
            iRetVal = -1
          End If
          If Para.UseEnumFlags Then
            sbFailure.AppendLine(Para.ParameterName)
            iRetVal = -1
          End If
          If Para.UseNumericRange Then
            sbFailure.AppendLine(Para.ParameterName)
            iRetVal = -1
          End If
        End If
      End If
    Next

    ' Ausgabe.
    If iRetVal < 0 Then
      ' The output text is only written on failure and holds one parameter name per line.
      sMissingParameterValue = sbFailure.ToString()
    End If

    Return iRetVal

  End Function

  ''' <summary>
  ''' Funktion zum suche nach ungültigen selektierten Parametern.
  ''' </summary>
  ''' <param name="sInvalidParameter">Ausgabe, welcher Parameter ungültig ist.</param>
  ''' <returns>0 bei Erfolg, -1 sonst.</returns>
  Public Function CheckForInvalidSelectedParameter(ByRef sInvalidParameter As String) As Integer

    Dim sbFailure As New StringBuilder()
    Dim iRetVal As Integer = 0

    For Each Para As LOGIClinkParameter In Me.liAllParameters
      ' Only selected parameters are checked, so an invalid unselected one does not cause -1.
      If Para.Selected AndAlso Not Para.IsValid Then
        sbFailure.AppendLine(Para.ParameterName)
        iRetVal = -1
      End If
    Next

    ' Ausgabe.
    If iRetVal < 0 Then
      sInvalidParameter = sbFailure.ToString()
    End If

    Return iRetVal
  End Function

  Public Sub ResetACLParameter()

    ' Datenobjekte abarbeiten.
    For Each llp As LOGIClinkParameter In Me.liACLParameters
      If llp.ACLParameter Then
        ' With every ACL value at "0", a following UpdateACLSetting assigns level 0 to all three
        ' layers of each governed parameter.
        llp.Value = "0"
      End If
    Next

  End Sub

  Public Function IsValid(ByVal liParameter As List(Of KeyValuePair(Of Integer, Byte()))) As List(Of String)

    Dim liInValid As New List(Of String)

    For Each kv As KeyValuePair(Of Integer, Byte()) In liParameter

      ' Suche den Parameter.
      Dim llp As LOGIClinkParameter = Nothing
      ' The first parameter with the pair's UUID is used; its own IsValid state as it currently
      ' stands decides whether its name is collected.
      For Each Para As LOGIClinkParameter In Me.liAllParameters
        If Para.UUID = kv.Key Then
          llp = Para
          Exit For
        End If
      Next

      ' Prüfe ob er Gültig ist, wenn ja, merken.
      If Not llp.IsValid Then
        liInValid.Add(llp.ParameterName)
      End If

    Next

    Return liInValid

  End Function

#End Region

#Region "Interne Funktionen"

  Private Function ParseStringToParameter(sInputString As String, vJsonVersion As Version) As Integer


    Try

      ' ToString(3) yields major.minor.build, so the text matches the two strings CheckJSONVersion
      ' accepts.
      Select Case vJsonVersion.ToString(3)

        Case "1.0.0"

          ' Deserialize the JSON string,
          ' Create JSON Parameter List.
          Dim roParameter As RootObject100 = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of RootObject100)(sInputString)
          CreateParameterJSON(roParameter)

        Case "1.0.1"

          ' Deserialize the JSON string,
          ' Create JSON Parameter List.
          Dim roParameter As RootObject101 = New System.Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of RootObject101)(sInputString)
          CreateParameterJSON(roParameter)

        Case Else
          Return -1

      End Select

      ' Dictionary.Add throws on a duplicate group ID; the catch below turns that, like any
      ' deserialization error, into -1.
      Me.GenerateGroupDictionary()

    Catch ex As Exception
      ' Fehler beim Lesen, war keine gültige JSON Datei.
      Return -1
    End Try

    Return 0

  End Function

  Private Function GetGroup(ByVal GroupNumber As Integer) As LogicLinkGroups

    For Each llg As LogicLinkGroups In Me.liGroups
      If llg.ID = GroupNumber Then
        Return llg
      End If
    Next llg

    Return Nothing
  End Function

  Private Sub DrawParameters(ByRef paParameters As Panel)

    Dim iPosY As Integer
    Dim iRunningNumber As Integer = 0

    For Each llParameter As LOGIClinkParameter In Me.liAllParameters
      Dim paParameter As Panel = llParameter.FullPanel
      If paParameter.Visible Then
        iPosY = iRunningNumber * paParameter.Size.Height + 50
        iRunningNumber += 1

        ' Position.
        paParameter.Location = New Point(0, iPosY)

        ' Das Panel zur Baumstruktur hinzufügen.
        paParameters.Controls.Add(paParameter)

      End If
    Next

  End Sub

  Private Sub DrawParametersSelection(ByRef paParameters As Panel)

    Dim iPosY As Integer
    Dim iRunningNumber As Integer = 0

    For Each llParameter As LOGIClinkParameter In Me.liAllParameters
      Dim paParameter As Panel = llParameter.SelectPanel
      If paParameter.Visible Then
        iPosY = iRunningNumber * paParameter.Size.Height + 50
        iRunningNumber += 1

        ' Position.
        paParameter.Location = New Point(0, iPosY)

        ' Das Panel zur Baumstruktur hinzufügen.
        paParameters.Controls.Add(paParameter)

      End If
    Next
  End Sub


  ''' <summary>
  ''' Funktion zum erzeugen des Baums aus Parameterknoten, welche mit der Gruppennummer 
  ''' assoziiert sind.
  ''' </summary>
  Private Sub CreateTreeNodes()
    ' The root node is labelled with the config version and carries NODE_ID_GENERAL as its ID.
    Me.tnParameterTreeNode = New LOGIClinkTreeNode(Me.vConfigVersion.ToString(), NODE_ID_GENERAL, False, String.Empty)
    Me.tnParameterTreeNode.SetNodeAsView()

    For Each llg As LogicLinkGroups In Me.liGroups
      Dim lltnGroupNode As LOGIClinkTreeNode

      ' Prüfen ob Node schon (automatisch durch Sub erzeugt) existiert.
      If Me.tnParameterTreeNode.ContainsID(llg.ID) Then
        ' Get Existing Node (Wurde schon als Subgruppe hinzugefügt)
        lltnGroupNode = Me.tnParameterTreeNode.GetNodeOverID(llg.ID)
        lltnGroupNode.SetGroupName(llg.ShowName)
        lltnGroupNode.SetACLGroup(llg.ACL_Group)
      Else
        ' Create new Node
        lltnGroupNode = Me.tnParameterTreeNode.AddNodeToList(llg.ShowName, llg.ID, llg.ACL_Group, Me.tnParameterTreeNode.GroupName)
      End If

      ' Prüfen ob Untergruppen existieren und hinzufügen.
      If llg.ListOfSubGroups IsNot Nothing AndAlso llg.ListOfSubGroups.Count > 0 Then
        For Each iSubGroupID As Integer In llg.ListOfSubGroups
          ' Only the ID is registered here; the node receives its real name when its own group
          ' entry is processed later in the loop.
          lltnGroupNode.AddNodeToList(iSubGroupID, llg.ShowName)
        Next
      End If

    Next

    ' Weisen den Parametern den passenden Knoten zu
    For Each llp As LOGIClinkParameter In Me.liParameters
      ' Parameters with group ID -1 are not placed in the tree; any other ID must already exist as
      ' a node, otherwise building fails with an exception.
      If llp.GroupID <> -1 Then
        Dim lltnPara As LOGIClinkTreeNode
        If Me.tnParameterTreeNode.ContainsID(llp.GroupID) Then
          lltnPara = Me.tnParameterTreeNode.GetNodeOverID(llp.GroupID)
        Else
          Throw New Exception("Das sollte nicht pasieren!? Daten fehlerhaft?")
        End If

        lltnPara.AddParameterToList(llp)
      End If
    Next

    ' The ACL list may still be Nothing when the JSON had no ACL entry, so an empty list stands in
    ' for it.
    For Each llp As LOGIClinkParameter In If(Me.liACLParameters, New List(Of LOGIClinkParameter)())
      If llp.GroupID <> -1 Then
        Dim lltnPara As LOGIClinkTreeNode
        If Me.tnParameterTreeNode.ContainsID(llp.GroupID) Then
          lltnPara = Me.tnParameterTreeNode.GetNodeOverID(llp.GroupID)
        Else
          Throw New Exception("Das sollte nicht pasieren!? Daten fehlerhaft?")
        End If

        lltnPara.AddParameterToList(llp)
      End If
    Next

  End Sub

#Region "JSON Functions"

  Private Sub CreateParameterJSON(roParameter As RootObject100)

    ' Check if it contains Groups in new JSON format
    Dim bACLExists As Boolean = False

    ' The ACL entry is only noted here and handled after the loop, so ACL groups always follow the
    ' ordinary groups whatever their position in the JSON.
    For Each kv In roParameter.DictionaryGroups
      If kv.Key.Equals("ACL", StringComparison.CurrentCultureIgnoreCase) Then
        bACLExists = True
      Else

        If liGroups Is Nothing Then
          Me.liGroups = New List(Of LogicLinkGroups)()
        End If

        If liParameters Is Nothing Then
          Me.liParameters = New List(Of LOGIClinkParameter)()
        End If

        ' The group ID is the count of groups added so far, which includes sub-groups created by
        ' earlier iterations.
        Dim llg As New LogicLinkGroups(liGroups.Count, -1, kv.Key, -1, False)
        liGroups.Add(llg)

        BuildParameters(kv.Value, llg)
      End If
    Next

    ' Special Behandlung für ACL Regel - wird als Gruppe gesehen aber ist keine
    If bACLExists Then
      ' Only the first ACL parameter of the 1.0.0 layout is read.
      BuildACLInfos(roParameter.DictionaryGroups("ACL")(0))
    End If

    ' Ordinary parameters come first and ACL parameters after them; the UUID dictionary built next
    ' requires all UUIDs to be unique.
    liAllParameters = New List(Of LOGIClinkParameter)
    If liParameters IsNot Nothing AndAlso liParameters.Count > 0 Then
      liAllParameters.AddRange(liParameters)
    End If
    If liACLParameters IsNot Nothing AndAlso liACLParameters.Count > 0 Then
      liAllParameters.AddRange(liACLParameters)
    End If

    Me.GenerateDictionary()

  End Sub

  Private Sub CreateParameterJSON(roParameter As RootObject101)

    ' Check if it contains Groups in new JSON format
    Dim bACLExists As Boolean = False
    Dim iGroupID As Integer = 1

    For Each kv In roParameter.DictionaryGroups
      If kv.Key.Equals("ACL", StringComparison.CurrentCultureIgnoreCase) Then
        bACLExists = True
      Else

        If liGroups Is Nothing Then
          Me.liGroups = New List(Of LogicLinkGroups)()
        End If

        If liParameters Is Nothing Then
          Me.liParameters = New List(Of LOGIClinkParameter)()
        End If

        ' Top-level IDs run 1, 2, 3 in dictionary order; these values feed the ID scheme of every
        ' nested group.
        Dim llg As New LogicLinkGroups(iGroupID, -1, kv.Key, -1, False)
        liGroups.Add(llg)
        iGroupID += 1

        BuildParameters(kv.Value, llg)
      End If
    Next

    ' Special Behandlung für ACL Regel - wird als Gruppe gesehen aber ist keine
    If bACLExists Then
      ' The 1.0.1 overload takes the whole ACL list and creates one group per ACL parameter.
      BuildACLInfos(roParameter.DictionaryGroups("ACL"))
    End If

    liAllParameters = New List(Of LOGIClinkParameter)
    If liParameters IsNot Nothing AndAlso liParameters.Count > 0 Then
      liAllParameters.AddRange(liParameters)
    End If
    If liACLParameters IsNot Nothing AndAlso liACLParameters.Count > 0 Then
      liAllParameters.AddRange(liACLParameters)
    End If

    Me.GenerateDictionary()

  End Sub

  Private Sub BuildParameters(liJSONParameters As List(Of Parameter100), ByRef llgMainGroup As LogicLinkGroups)

    ' Now Create all other Parameters.
    For Each pi100 In liJSONParameters

      Dim iParaACLUUID As Integer = pi100.ACLfieldUUID
      Dim sParaDescription As String = pi100.ParameterDescription

      ' Old JSON Struct.
      Dim iRuntImeID As Integer = pi100.RuntimeParameterID
      Dim iSystemID As Integer = pi100.SystemParameterID
      Dim iProductionID As Integer = pi100.ProdParameterID

      ' With a single sub-group, its fields attach directly to the main group; with several, they
      ' are split into nested groups; with none, the JSON parameter yields nothing.
      If pi100.Subgroups.Count = 1 Then

        For Each oTmp As Field In pi100.Subgroups(0).Fields

          Dim llpTmp As LOGIClinkParameter = Nothing

          ' Fields named "User" and "Date" are also kept in dedicated fields; a field is added
          ' only when JSONParaToLLPara accepts its type.
          If oTmp.Name.Equals("User") Then
            If Me.JSONParaToLLPara(oTmp, llpTmp, iParaACLUUID, llgMainGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
              Me.llpUser = llpTmp
              Me.liParameters.Add(llpUser)
            End If
          ElseIf oTmp.Name.Equals("Date") Then
            If Me.JSONParaToLLPara(oTmp, llpTmp, iParaACLUUID, llgMainGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
              Me.llpDate = llpTmp
              Me.liParameters.Add(llpDate)
            End If
          Else
            If Me.JSONParaToLLPara(oTmp, llpTmp, iParaACLUUID, llgMainGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
              Me.liParameters.Add(llpTmp)
            End If
          End If

        Next
      ElseIf pi100.Subgroups.Count > 1 Then

        ' Nested IDs start at main ID times 100 plus the parameter's list index times 10, e.g.
        ' main group 2 and index 2 start at 220.
        DisassembleSubGroups(pi100.Subgroups, sParaDescription, llgMainGroup, llgMainGroup.ID * 100 + liJSONParameters.IndexOf(pi100) * 10, iParaACLUUID, iRuntImeID, iSystemID, iProductionID)
      End If

    Next
  End Sub

  Private Sub BuildParameters(liJSONParameters As List(Of Parameter101), ByRef llgMainGroup As LogicLinkGroups)

    ' Now Create all other Parameters.
    For Each pi101 In liJSONParameters

      Dim iParaACLUUID As Integer = pi101.ACLfieldUUID
      Dim sParaDescription As String = pi101.ParameterDescription

      ' Old JSON Struct.
      Dim iRuntImeID As Integer = pi101.RuntimeParameterID
      Dim iSystemID As Integer = pi101.SystemParameterID
      Dim iProductionID As Integer = pi101.ProdParameterID

      ' New JSON Format.
      Dim llgThisGroup As New LogicLinkGroups(1 + llgMainGroup.ID * 100 + liJSONParameters.IndexOf(pi101) * 10, -1, pi101.ParameterDescription, pi101.SizeInBytes, False)
      ' The parent name with a trailing dot is stored as a prefix for the group path.
      llgThisGroup.ParentGroup = llgMainGroup.ShowName + "."

      ' Registering the ID in the main group lets CreateTreeNodes create the child node as a
      ' placeholder before it reaches this group.
      llgMainGroup.AddIDToSubGroups(llgThisGroup.ID)
      liGroups.Add(llgThisGroup)

      If pi101.Subgroups.Count = 1 Then

        For Each oTmp As Field In pi101.Subgroups(0).Fields

          Dim llpTmp As LOGIClinkParameter = Nothing

          If oTmp.Name.Equals("User") Then
            If Me.JSONParaToLLPara(oTmp, llpTmp, iParaACLUUID, llgThisGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
              Me.llpUser = llpTmp
              Me.liParameters.Add(llpUser)
            End If
          ElseIf oTmp.Name.Equals("Date") Then
            If Me.JSONParaToLLPara(oTmp, llpTmp, iParaACLUUID, llgThisGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
              Me.llpDate = llpTmp
              Me.liParameters.Add(llpDate)
            End If
          Else
            If Me.JSONParaToLLPara(oTmp, llpTmp, iParaACLUUID, llgThisGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
              Me.liParameters.Add(llpTmp)
            End If
          End If

        Next

      ElseIf pi101.Subgroups.Count > 1 Then

        ' Nested groups of a 1.0.1 parameter start at its group ID times 10, so group 231 numbers
        ' its sub-groups from 2310.
        DisassembleSubGroups(pi101.Subgroups, sParaDescription, llgThisGroup, llgThisGroup.ID * 10, iParaACLUUID, iRuntImeID, iSystemID, iProductionID)
      End If

    Next

  End Sub

  Private Sub DisassembleSubGroups(ByVal oParentSubGroup As List(Of Subgroup), ByVal sPreviousGroup As String, ByVal llgParent As LogicLinkGroups, ByVal iChildAddress As Integer, ByVal iParaACLUUID As Integer, ByVal iRuntImeID As Integer, ByVal iSystemID As Integer, ByVal iProductionID As Integer)

    Dim iRunningCounter As Integer

    For Each oSubgroup As Subgroup In oParentSubGroup

      iRunningCounter = 0
      ' Sibling groups take consecutive IDs starting at iChildAddress, and each group's own
      ' children start at ten times its ID: with a start of 220, siblings get 220 and 221, and
      ' their children start at 2200 and 2210.
      Dim llgTmpGroup As New LogicLinkGroups(iChildAddress, iParaACLUUID, oSubgroup.SubgroupDescription, -1, False)
      llgTmpGroup.ParentGroup = sPreviousGroup + "."
      llgParent.AddIDToSubGroups(llgTmpGroup.ID)
      iRunningCounter = iChildAddress * 10
      iChildAddress += 1
      liGroups.Add(llgTmpGroup)

      If Not oSubgroup.Subgroups Is Nothing AndAlso oSubgroup.Subgroups.Count > 0 Then
        ' Unterstrukturen zu Untergruppen machen.
        DisassembleSubGroups(oSubgroup.Subgroups, llgTmpGroup.ShowName, llgTmpGroup, iRunningCounter, iParaACLUUID, iRuntImeID, iSystemID, iProductionID)
        ' Only the local counter moves here; the recursion has already used its own copy of the
        ' address.
        iRunningCounter += 1
      End If

      If Not oSubgroup.Fields Is Nothing AndAlso oSubgroup.Fields.Count > 0 Then
        For Each oField As Field In oSubgroup.Fields
          Dim oPara As LOGIClinkParameter = Nothing
          ' Fields are created after nested groups and belong to this level's group; rejected
          ' field types are left out.
          If Me.JSONParaToLLPara(oField, oPara, iParaACLUUID, llgTmpGroup.ID, iRuntImeID, iSystemID, iProductionID) Then
            Me.liParameters.Add(oPara)
          End If
        Next
      End If

    Next

  End Sub

  Private Sub BuildACLInfos(paACL As Parameter100)

    Dim iParaACLUUID As Integer = paACL.ACLfieldUUID
    Dim sParaDescription As String = paACL.ParameterDescription

    ' Old JSON Struct.
    Dim iRuntImeID As Integer = paACL.RuntimeParameterID
    Dim iSystemID As Integer = paACL.SystemParameterID
    Dim iProductionID As Integer = paACL.ProdParameterID

    ' The ACL root group takes the current group count as its ID and is flagged as an ACL group,
    ' which CreateTreeNodes passes on to the node.
    Dim llgACL As New LogicLinkGroups(liGroups.Count, iParaACLUUID, "ACL", paACL.SizeInBytes, True)
    liGroups.Add(llgACL)

    ' The ACL list is replaced, not appended to, so only the last call's fields remain.
    Me.liACLParameters = New List(Of LOGIClinkParameter)()

    For Each psACLRules In paACL.Subgroups

      ' Each rule group's ID is the ACL ID times 100 plus the sub-group count read before the new
      ' ID is registered.
      Dim llgTmpGroup As New LogicLinkGroups(llgACL.ID * 100 + llgACL.SubGroupCount, iParaACLUUID, psACLRules.SubgroupDescription, -1, True)
      llgACL.AddIDToSubGroups(llgTmpGroup.ID)
      liGroups.Add(llgTmpGroup)

      For Each oTmp As Field In psACLRules.Fields

        Dim oPara As LOGIClinkParameter = Nothing
        ' The extra True marks the created parameters as ACL parameters so SetLoadSet and
        ' CreateTreeNodes can tell them apart later.
        If Me.JSONParaToLLPara(oTmp, oPara, iParaACLUUID, llgTmpGroup.ID, iRuntImeID, iSystemID, iProductionID, True) Then
          Me.liACLParameters.Add(oPara)
        End If

      Next

    Next

  End Sub

  Private Sub BuildACLInfos(paACL As List(Of Parameter101))

    Dim iIndex As Integer = liGroups.Count
    ' Unlike the 1.0.0 layout, the ACL root carries no UUID and no size; those move to one group
    ' per ACL parameter below.
    Dim llgACL As New LogicLinkGroups(iIndex, -1, "ACL", -1, True)
    liGroups.Add(llgACL)

    Me.liACLParameters = New List(Of LOGIClinkParameter)()

    For Each oParamACL In paACL

      Dim iParaACLUUID As Integer = oParamACL.ACLfieldUUID
      Dim sParaDescription As String = oParamACL.ParameterDescription

      ' Old JSON Struct.
      Dim iRuntImeID As Integer = oParamACL.RuntimeParameterID
      Dim iSystemID As Integer = oParamACL.SystemParameterID
      Dim iProductionID As Integer = oParamACL.ProdParameterID

      ' Three levels are built: the ACL root, one group per ACL parameter, and one group per rule
      ' sub-group, each child ID being its parent's ID times 100 plus a count.
      Dim llgTmpACLGroup As New LogicLinkGroups(iIndex * 100 + llgACL.SubGroupCount, oParamACL.ACLfieldUUID, oParamACL.ParameterDescription, oParamACL.SizeInBytes, True)
      llgACL.AddIDToSubGroups(llgTmpACLGroup.ID)
      liGroups.Add(llgTmpACLGroup)

      For Each psACLRules In oParamACL.Subgroups

        ' New Setup for Groups/SubGroups
        Dim llgTmpGroup As New LogicLinkGroups(llgTmpACLGroup.ID * 100 + llgTmpACLGroup.SubGroupCount, iParaACLUUID, psACLRules.SubgroupDescription, -1, True)
        llgTmpACLGroup.AddIDToSubGroups(llgTmpGroup.ID)
        liGroups.Add(llgTmpGroup)

        For Each oTmp As Field In psACLRules.Fields

          Dim oPara As LOGIClinkParameter = Nothing
          If Me.JSONParaToLLPara(oTmp, oPara, iParaACLUUID, llgTmpGroup.ID, iRuntImeID, iSystemID, iProductionID, True) Then
            Me.liACLParameters.Add(oPara)
          End If

        Next

      Next
    Next
  End Sub

  Private Function JSONParaToLLPara(oTmp As Field, ByRef oPara As LOGIClinkParameter, iParaACLUUID As Integer, iGrouID As Integer, iRuntImeID As Integer, iSystemID As Integer, iProductionID As Integer, Optional bACLParameter As Boolean = False) As Boolean

    ' New JSON Struct.
    Dim bIsBigInteger As Boolean = False

    ' Every field starts with an empty default and carries the IDs of its JSON parameter, its
    ' group and its structure offsets and sizes.
    oPara = New LOGIClinkParameter With {
          .ToolTip = Me.oToolTip,
          .DefaultValue = String.Empty,
          .UUID = oTmp.UUID,
          .ACL_UUID = iParaACLUUID,
          .GroupID = iGrouID,
          .RunTimeParaID = iRuntImeID,
          .SystemParaID = iSystemID,
          .ProductionParaID = iProductionID,
          .ParameterName = oTmp.Name,
          .SizeInStructBytes = oTmp.SizeInStructureInBytes,
          .OffsetInStructBytes = oTmp.OffsetInStructureInBytes,
          .SizeInBits = oTmp.FieldDescription.ActualSizeInBits,
          .OffsetInBits = oTmp.FieldDescription.BitOffset,
          .Hint = oTmp.FieldDescription.Hint,
          .ACLParameter = bACLParameter
        }


    ' The field type decides how the value is handled; an unknown type returns False and the
    ' caller drops the field.
    Select Case oTmp.FieldDescription.Type

      Case "ByteArray"
        oPara.UseAsByteArray = True
        ' Byte arrays take their maximum length from the element count and may be empty.
        oPara.MaxLength = oTmp.FieldDescription.NumberOfElements.Value
        oPara.MinLength = 0

      Case "Numeric flags"

        ' "Numeric flags" becomes a flag set only when the description asks for it, otherwise a
        ' plain enum.
        If oTmp.FieldDescription.UseEnumFlags Then
          oPara.UseEnumFlags = True
        Else
          oPara.UseEnum = True
        End If

      Case "Numeric enum"
        oPara.UseEnum = True

      ' No flag is set; the range and unit handling below runs for every accepted type.
      Case "Numeric range"
        ' Wird immer ausgeführt.


      Case "String", "RootTopicString"
        oPara.UseAsString = True
        oPara.MinLength = oTmp.FieldDescription.MinLength.Value
        oPara.MaxLength = oTmp.FieldDescription.MaxLength.Value

      Case "HostnameIPString"
        oPara.UseAsString = True
        oPara.MinLength = oTmp.FieldDescription.MinLength.Value
        oPara.MaxLength = oTmp.FieldDescription.MaxLength.Value
        ' These bounds survive the range step below because bIsBigInteger skips the reset to zero.
        oPara.MinValue = 32
        oPara.MaxValue = 255
        bIsBigInteger = True

      Case Else
        Return False
    End Select

    ' A range is taken only when exactly one is given and the field is not a byte array; with zero
    ' or several ranges the bounds fall back to 0 and 0, except for hostname strings.
    If oTmp.FieldDescription.AllowedRanges IsNot Nothing AndAlso oTmp.FieldDescription.AllowedRanges.Count = 1 AndAlso Not oPara.UseAsByteArray Then

      ' Create Vector of allowed Values.
      oPara.MinValue = oTmp.FieldDescription.AllowedRanges(0).Min
      oPara.MaxValue = oTmp.FieldDescription.AllowedRanges(0).Max

      ' If Numeric Value, use factor.
    ElseIf Not bIsBigInteger Then
      oPara.MinValue = 0
      oPara.MaxValue = 0
    End If

    ' Decompose Factor and unit
    If oTmp.FieldDescription.Units IsNot Nothing AndAlso oTmp.FieldDescription.Units.Length > 0 Then

      ' The optional group lets the pattern match at position 0 even without a number, so a
      ' leading run of digits and dots becomes the factor and the rest is the unit.
      Dim rgJSONFactor As New Regex("(?<Factor>[0-9\.]+)?")
      Dim mFactor As Match = rgJSONFactor.Match(oTmp.FieldDescription.Units)

      If mFactor.Groups("Factor").Value.Length > 0 Then
        ' Bounds are scaled by the factor: for Units "0.1 V" and a range 0 to 1000 the factor is
        ' 0.1 and the bounds become 0 and 100.
        oPara.Factor = CDbl(clsConvert.convertObjectToCulture(mFactor.Groups("Factor").Value, GetType(Double), "en-US", "de-DE"))
        oPara.MinValue = oPara.MinValue * oPara.Factor
        oPara.MaxValue = oPara.MaxValue * oPara.Factor
      Else
        oPara.Factor = 0
      End If

      ' Only the factor's length is removed, so "0.1 V" leaves " V" with its leading space, and
      ' "mA" with no factor stays "mA" with factor 0.
      oPara.Unit = oTmp.FieldDescription.Units.Remove(0, mFactor.Groups("Factor").Value.Length)
    Else
      oPara.Unit = Nothing
      oPara.Factor = 0
    End If

    ' Decompose Enums to Class
    If oTmp.FieldDescription.UsedEnum IsNot Nothing Then

      Dim liEnum As New List(Of Tuple(Of Int32, String, String))

      ' When Enum Flags..
      For Each oEnum As AllowedEnum In oTmp.FieldDescription.UsedEnum
        ' For flag sets, entries with a value of zero or less are skipped; plain enums keep every
        ' entry.
        If Not oPara.UseEnumFlags OrElse oPara.UseEnumFlags AndAlso oEnum.Value_Flag > 0 Then
          liEnum.Add(Tuple.Create(Of Int32, String, String)(oEnum.Value_Flag, oEnum.Description, oEnum.Name))
        End If
      Next

      ' Each entry becomes a tuple of value, description and name.
      oPara.LLEnum = New LOGIClinkEnum(liEnum)

    Else
      oPara.LLEnum = Nothing
    End If
    Return True
  End Function

  Private Sub GenerateReadableTexts(ByRef liEnum As List(Of AllowedEnum))

    Dim liSplitText As New List(Of String())
    Dim sSplit As String() = Nothing
    Dim bFound As Boolean = False
    For Each allowEnumEntry As AllowedEnum In liEnum
      liSplitText.Add(allowEnumEntry.Name.Split("_"c))
      If sSplit Is Nothing OrElse sSplit.Length < liSplitText.Last.Length Then
        sSplit = liSplitText.Last
      End If
    Next

    ' Order by.

    Dim iFirstNonEqual As Integer = 0

    If sSplit.Count > 1 Then

      While Not bFound

        ' Suche nach einem unterschied im ersten Element

        Dim bEqual As Boolean = True
        For Each sTmp As String() In liSplitText
          If Not sTmp(iFirstNonEqual).Equals(sSplit(iFirstNonEqual)) Then
            bEqual = False
            Exit For
          End If
        Next

        If bEqual Then
          iFirstNonEqual += 1
        Else
          bFound = True
        End If

      End While

    End If


    For irun As Integer = 0 To (liEnum.Count - 1)

      Dim sbResult As New StringBuilder()

      For i As Integer = iFirstNonEqual To liSplitText(irun).Count - 1
        sbResult.Append(liSplitText(irun)(i) & " ")
      Next

      liEnum(irun).Name = sbResult.ToString
    Next

  End Sub

  Private Function CheckJSONVersion(sJSONInput As String) As Version

    ' Find the JSON file.    "JSONStructureVersion": "1.0.0",
    Dim rgJSONVersion As New Regex(".*""JSONStructureVersion"": ""(?<Version>[0-9\.]+)""")
    ' Only the first match counts; the pattern needs exactly one space after the colon.
    Dim mVersion As MatchCollection = rgJSONVersion.Matches(sJSONInput)
    If mVersion.Count > 0 Then

      Dim liJSONversions As New List(Of Version)()
      ' The Version constructor parses the captured text; "1.0" has no build part and so is not
      ' equal to 1.0.0.
      Dim oFoundVersion As New Version(mVersion(0).Groups("Version").Value)

      liJSONversions.Add(New Version("1.0.0"))
      liJSONversions.Add(New Version("1.0.1"))

      ' Version compares by value, so only these two structure versions are accepted.
      If liJSONversions.Contains(oFoundVersion) Then
        Return oFoundVersion
      Else
        Return Nothing
      End If

    Else
      Return Nothing
    End If

  End Function

#End Region

  Private Sub GenerateDictionary()

    Me.dicAllParameter = New Dictionary(Of Integer, LOGIClinkParameter)()

    For Each oPara As LOGIClinkParameter In Me.liAllParameters
      ' The UUID must be unique; a duplicate makes Add throw an ArgumentException.
      Me.dicAllParameter.Add(oPara.UUID, oPara)
    Next
  End Sub

  Private Sub GenerateGroupDictionary()

    Me.dicGroups = New Dictionary(Of Integer, LogicLinkGroups)()

    For Each oGroup As LogicLinkGroups In Me.liGroups
      ' Group IDs must be unique for the same reason; a collision throws instead of overwriting.
      Me.dicGroups.Add(oGroup.ID, oGroup)
    Next
  End Sub


#End Region

End Class
