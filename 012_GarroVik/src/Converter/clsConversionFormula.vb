Imports System.Text
Imports Garrovik.SQLDBXMLStore

Namespace Converter
    ''' <summary>
    ''' One conversion formula stored in the ConversionFormula table: the target parameter's value
    ''' is given by Formula over SourceParameter, with optional per-source limitation rules. Only
    ''' attributed properties are stored as fields; source parameters are written separately by
    ''' toXML.
    ''' </summary>
    <SQLDBXMLStore.clsClassDescriptorAttribut(enTableNames.ConversionFormula)> _
    Public Class clsConversionFormula
        Implements ISerializationInterface
        Implements IComparable(Of clsConversionFormula)

        Private intID As Integer = -1
        Private bUserSelected As Boolean
        Private iPS As Integer = 0
        Private intTargetPCCommonID As Integer = -1
        Private oTargetParameter As ObjectData.clsPCParamCommon
        Private lstSourceParameter As Generic.List(Of ObjectData.clsPCParamCommon)
        Private sFormula As String
        Private sRules3DLimitation As String
        Private arSeparated3DRulesLimitation As String()() = {}
        Private lstRules3DLimitation As Generic.List(Of String()) = Nothing
        Private sDescription As String
        Private iOrder As Integer = -1

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.ConversionFormula, True)> Public Property ID As Integer
            Get
                Return intID
            End Get
            Set(value As Integer)
                intID = value
            End Set
        End Property

        <clsFieldDescriptor("UserSelected", GetType(Boolean), False, False, enTableNames.ConversionFormula, False)> Public Property UserSelected As Boolean
            Get
                Return bUserSelected
            End Get
            Set(value As Boolean)
                bUserSelected = value
            End Set
        End Property

        <clsFieldDescriptor("Order", GetType(Integer), -1, False, enTableNames.ConversionFormula, False)> Public Property Order As Integer
            Get
                Return iOrder
            End Get
            Set(value As Integer)
                iOrder = value
            End Set
        End Property

        <clsFieldDescriptor("ParameterSet", GetType(Integer), 0, False, enTableNames.ConversionFormula, False)> _
        Public Property ParameterSetCounter() As Integer
            Get
                Return iPS
            End Get
            Set(ByVal value As Integer)
                iPS = value
            End Set
        End Property

        <clsFieldDescriptor("Description", GetType(String), "", False, enTableNames.ConversionFormula, False)> _
        Public Property Description() As String
            Get
                Return sDescription
            End Get
            Set(ByVal value As String)
                sDescription = value
            End Set
        End Property

        ''' <summary>
        ''' The PCCommonID of the target Parameter
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <clsFieldDescriptor("TargetPCCommonID", GetType(Integer), -1, False, enTableNames.ConversionFormula, False)> _
        Public Property TargetParameterPCCommonID As Integer
            Get
                ' Once TargetParameter is set, its ID wins; the setter only changes the fallback,
                ' so setting it then has no visible effect.
                If Me.TargetParameter IsNot Nothing Then Return TargetParameter.ID Else Return intTargetPCCommonID
            End Get
            Set(ByVal value As Integer)
                intTargetPCCommonID = value
            End Set
        End Property

        ''' <summary>
        ''' The target Parameter
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TargetParameter As ObjectData.clsPCParamCommon
            Get
                Return oTargetParameter
            End Get
            Set(ByVal value As ObjectData.clsPCParamCommon)
                oTargetParameter = value
            End Set
        End Property

        Public Property SourceParameter As Generic.List(Of ObjectData.clsPCParamCommon)
            Get
                Return lstSourceParameter
            End Get
            Set(ByVal value As Generic.List(Of ObjectData.clsPCParamCommon))
                lstSourceParameter = value
                ' Re-parses at once, because definitions are matched to source parameters by count
                ' and position.
                parseRulesLimitation()
            End Set
        End Property

        <clsFieldDescriptor("Formula", GetType(String), "", False, enTableNames.ConversionFormula, False)> _
        Public Property Formula() As String
            Get
                Return sFormula
            End Get
            Set(ByVal value As String)
                sFormula = value
            End Set
        End Property

        Public ReadOnly Property IsRulesLimitationAvailable As Boolean
            Get
                ' VB string comparison treats Nothing as "", so an unset rules string means no
                ' rules.
                Return Me.Rules3DLimitation <> ""
            End Get
        End Property

        <clsFieldDescriptor("Limitation", GetType(String), "", False, enTableNames.ConversionFormula, False)> _
        Public Property Rules3DLimitation() As String
            Get
                Return sRules3DLimitation
            End Get
            Set(ByVal value As String)
                ' Does not re-parse. Once parsed, the cached arrays keep the previous rules, so
                ' set this before SourceParameter.
                sRules3DLimitation = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a String Array with 1 or 2 String Arrays. The first two dimensions string index
        '''     contains the array with an array of 3 string { default value, minimum 3D condition definition, maximum 3D condition definition }
        ''' </summary>
        ''' <value>String-Array [1 or 2] of String-Array[SourceParameter.Count] of Strings [default value, minimum value, maximum value]</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SeparatedRulesLimitation As String()()
            Get
                ' Parses only when never parsed before; later reads return the cached result.
                If lstRules3DLimitation Is Nothing Then Call Me.parseRulesLimitation()
                Return Me.arSeparated3DRulesLimitation
            End Get
        End Property

        ''' <summary>
        ''' List of String Array[3] that start with a default value and end with minimum & maximum value that can be converted into a 3D array for the measurement row depending definition of minimum & maximum
        ''' </summary>
        ''' <value>List of String Array[3]  [default value, minimum value, maximum value]</value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RulesLimitationList As Generic.List(Of String())
            Get
                If lstRules3DLimitation Is Nothing Then Call Me.parseRulesLimitation()
                Return Me.lstRules3DLimitation
            End Get
        End Property

        Private Sub parseRulesLimitation()
            Me.lstRules3DLimitation = New Generic.List(Of String())
            ' the return array must exist (at minimum with empty strings
            ' if ConversionFormula is not assigned to the ConversionFormulaCollection the row limitation rules ae not yet applied
            '   for a generic check of rule validity just try to instance the traget X/Y/Parameter (even though this is the source Prameter)
            Me.arSeparated3DRulesLimitation = {New String() {}, New String() {}}
            If Me.IsRulesLimitationAvailable Then
                ' One definition per source parameter, separated by ';', each as
                ' "default|min|max". Example with two sources: "0|1|9;2" gives {"0","1","9"} and
                ' {"2","?","?"}; parts after the third are dropped.
                Dim arLimitationDefinition() As String = Me.sRules3DLimitation.Split(";"c)
                ' A count mismatch leaves both results empty and raises no error.
                If Me.SourceParameter.Count > 0 AndAlso arLimitationDefinition.Length <> Me.SourceParameter.Count Then
                    ' wrong number of definition -> skip evaluation of rules3D for this source PSD
                ElseIf Me.SourceParameter.Count = 0 And arLimitationDefinition.Length > 1 Then
                    ' wrong number of definition -> skip evaluation of rules3D for this source PSD
                Else
                    Dim iMax As Integer
                    ' ! in case of special row limitation parsing may be possible without a valid SourceParameter
                    iMax = CInt(IIf(Me.SourceParameter.Count > 0, Me.SourceParameter.Count, 1))
                    If iMax > Me.arSeparated3DRulesLimitation.Length Then ReDim Preserve Me.arSeparated3DRulesLimitation(iMax - 1)
                    Me.arSeparated3DRulesLimitation(iMax - 1) = New String(2) {}
                    For iDef As Integer = 0 To iMax - 1
                        Dim arDefinition As String() = New String(2) {}
                        Dim arDefParts() As String = arLimitationDefinition(iDef).Split("|"c)
                        If arDefParts.Length > 3 Then
                            arDefinition = New String() {arDefParts(0), arDefParts(1), arDefParts(2)}
                        ElseIf arDefParts.Length = 3 Then
                            arDefinition = arDefParts
                        ElseIf arDefParts.Length = 2 Then
                            arDefinition = New String() {arDefParts(0), arDefParts(1), "?"}
                        ElseIf arDefParts.Length = 1 Then
                            arDefinition = New String() {arDefParts(0), "?", "?"}
                        Else
                            arDefinition = New String(2) {}
                        End If
                        Me.arSeparated3DRulesLimitation(iDef) = arDefinition
                        Me.lstRules3DLimitation.Add(arDefinition)
                    Next
                End If
            Else
                ' Default rule for this special value: no any interpolation rules for conversion override, no row limitation
            End If
        End Sub


        ''' <summary>
        ''' An equality test, not an ordering: returns 0 only when the target and each source are
        ''' the same objects in the same order and Formula and the rules text match; otherwise -1,
        ''' never 1. ID, Order, Description and UserSelected are not compared, and SourceParameter
        ''' must be set on both.
        ''' </summary>
        Public Function CompareTo(other As clsConversionFormula) As Integer Implements IComparable(Of clsConversionFormula).CompareTo
            If Not Me.TargetParameter Is other.TargetParameter Then Return -1
            If Me.Formula <> other.Formula Then Return -1
            If Me.Rules3DLimitation <> other.Rules3DLimitation Then Return -1
            If Me.SourceParameter.Count <> other.SourceParameter.Count Then Return -1
            For ispd As Integer = 0 To Me.SourceParameter.Count - 1
                If Me.SourceParameter(ispd) IsNot other.SourceParameter(ispd) Then Return -1
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Writes the attributed fields, then the source parameters as Parameter elements carrying
        ''' only their ID, inside the object's element before its closing tag.
        ''' </summary>
        Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
            Dim strXML As New System.Text.StringBuilder
            ' write the root node for the table 
            strXML.Append(clsXmlHelper.getXmlStringFromObject(Of clsConversionFormula)(Me, Nothing, Nothing, Nothing, True, False))
            ' append a tag for the SourceParameterCounter count.
            Dim strClosingTag As String = clsXmlHelper.getClosingTagFromObject(Me.GetType)
            Dim strDependantXML As String = ""
            strDependantXML &= clsXmlHelper.getOpenXmlTag("SourceParameter")
            ' Order is kept because limitation definitions are matched to source parameters by
            ' position.
            For Each oSourceParameter As ObjectData.clsPCParamCommon In Me.SourceParameter
                Dim strDetail As String = " ID=""" & oSourceParameter.ID.ToString & """"
                strDependantXML &= clsXmlHelper.getOpenXmlTag("Parameter", strDetail)
                strDependantXML &= clsXmlHelper.getClosingTag("Parameter")
            Next
            strDependantXML &= clsXmlHelper.getClosingTag("SourceParameter")

            strXML.Append(strDependantXML)
            strXML.Append(strClosingTag)

            Return strXML.ToString()
        End Function

    End Class
End Namespace
