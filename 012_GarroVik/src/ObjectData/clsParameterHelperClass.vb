' Groups a base firmware parameter with a list of related argument parameters, and filters, looks
' up and serializes them. The base argument's relation type decides whether it counts as PC-side,
' firmware-side or both, and this gates which common ID it reports. getArgument matches across
' sides: a firmware change is matched on an argument's PC common ID, and a PC change on its
' firmware common ID. getXmlString appends the base's XML and then each argument's XML to one
' shared string. Before writing each argument, it stamps that argument's parameter-set details
' with the base's IDs, so setBaseArgument must come before serialization.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Garrovik.CustomTypeConverter
Imports Garrovik.DLGFile
Imports Garrovik.GUICommunication
Imports Garrovik.LogTextProvider
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.SQLDBXMLStore.Tools
Imports Garrovik.Tools

Namespace ObjectData
<System.SerializableAttribute()> _
Public Class clsParameterHelperClass
    Implements SQLDBXMLStore.ISerializationInterface
    ''' <summary>
    ''' Kept in insertion order; addArgument does no duplicate check, so the same argument can
    ''' appear more than once.
    ''' </summary>
    Private _lstArguments As New List(Of clsFirmwareParameterGeneric)
    Private _oArgument As clsFirmwareParameterGeneric
    Private _oBaseArgument As clsFirmwareParameterGeneric
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Yields Nothing until setBaseArgument has been called.
    ''' </summary>
    Public ReadOnly Property BaseArgument As clsFirmwareParameterGeneric
        Get
            If _oBaseArgument IsNot Nothing Then
                Return _oBaseArgument
            End If
            Return Nothing
        End Get
    End Property
    Public Sub setBaseArgument(oBaseArgument As clsFirmwareParameterGeneric)
        _oBaseArgument = oBaseArgument
    End Sub
    ''' <summary>
    ''' Returns 0 when the base is firmware-only. IsPCParameter reads _oBaseArgument directly, so
    ''' the base must be set before this is called.
    ''' </summary>
    Public Function getBaseArgumentPCCID() As Integer
        If IsPCParameter Then
            Return _oBaseArgument.PCParameterCommonID
        End If
        Return 0
    End Function
    Public Function getBaseArgumentFWCID() As Integer
        If IsFWParameter Then
            Return _oBaseArgument.FWParameterCommonID
        End If
        Return 0
    End Function
    ''' <summary>
    ''' EINS_ZU_EINS and NOT_SPECIFIED count as both PC and firmware parameters, so for them
    ''' IsPCParameter and IsFWParameter are both True; any relation type not listed falls through to
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsPCParameter As Boolean
        Get
            Select Case _oBaseArgument.Relationtype
                Case enPCFWRelationtype.EINS_ZU_EINS, enPCFWRelationtype.NOT_SPECIFIED, enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                    Return True
                Case enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                    Return False
            End Select
            Return False
        End Get
    End Property
    Public ReadOnly Property IsFWParameter As Boolean
        Get
            Select Case _oBaseArgument.Relationtype
                Case enPCFWRelationtype.EINS_ZU_EINS, enPCFWRelationtype.NOT_SPECIFIED, enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                    Return True
                Case enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                    Return False
            End Select
            Return False
        End Get
    End Property
    Public Sub addArgument(oArgument As clsFirmwareParameterGeneric)
        _lstArguments.Add(oArgument)
    End Sub
    ''' <summary>
    ''' Returns the first match in insertion order, or Nothing when nothing matches or the direction
    ''' is neither of the two handled values.
    ''' </summary>
    Public Function getArgument(intCommonID As Integer, oDirection As enNotifyDirection) As clsFirmwareParameterGeneric
        If oDirection = enNotifyDirection.FW_VALUE_CHANGED Then
            For Each oArgument In _lstArguments
                If oArgument.PCParameterCommonID = intCommonID Then
                    Return oArgument
                End If
            Next
        ElseIf oDirection = enNotifyDirection.PC_VALUE_CHANGED Then
            For Each oArgument In _lstArguments
                If oArgument.FWParameterCommonID = intCommonID Then
                    Return oArgument
                End If
            Next
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Example with PC_PARAM_IN_DATENZEILE and arguments [A(EINS_ZU_EINS),
    ''' B(FW_PARAM_IN_DATENZEILE), A]: A passes twice and B fails, so the result is [A, A], or [A]
    ''' when bParameterUnique is True. With EINS_ZU_EINS and bPCFWRelationStrict False, every
    ''' argument passes.
    ''' </summary>
    Public Function getArgumentList(oDirection As enPCFWRelationtype, Optional bPCFWRelationStrict As Boolean = True, Optional bParameterUnique As Boolean = False) As List(Of clsFirmwareParameterGeneric)
        Dim lstReturn As New List(Of clsFirmwareParameterGeneric)
        For Each oArgument In _lstArguments
            Dim bState As Boolean = False
            Select Case oDirection
                Case enPCFWRelationtype.EINS_ZU_EINS
                    ' Or does not short-circuit, so both sides are evaluated; the result is True
                    ' for every argument once strict matching is off.
                    bState = Not bPCFWRelationStrict Or oArgument.Relationtype = oDirection
                Case enPCFWRelationtype.PC_PARAM_IN_DATENZEILE
                    bState = oArgument.Relationtype = oDirection Or oArgument.Relationtype = enPCFWRelationtype.EINS_ZU_EINS
                Case enPCFWRelationtype.FW_PARAM_IN_DATENZEILE
                    bState = oArgument.Relationtype = oDirection Or oArgument.Relationtype = enPCFWRelationtype.EINS_ZU_EINS
                Case enPCFWRelationtype.NOT_SPECIFIED
                    bState = Not bPCFWRelationStrict
                Case Else
                    bState = Not bPCFWRelationStrict
            End Select
            If bState Then
                If bParameterUnique Then
                    If Not lstReturn.Contains(oArgument) Then
                        lstReturn.Add(oArgument)
                    End If
                Else
                    lstReturn.Add(oArgument)
                End If
            End If
        Next
        Return lstReturn
    End Function
    ''' <summary>
    ''' Serializes only the base argument, not the list, and needs the base to be set.
    ''' </summary>
    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
        Return BaseArgument.toXML
    End Function
    ''' <summary>
    ''' strArgument is passed ByRef and grows across calls. The Contains checks skip any fragment
    ''' already present, so shared parameters are written only once.
    ''' </summary>
    Public Function getXmlString(ByRef strArgument As String) As String
        Dim strReturn As String = String.Empty
        If BaseArgument IsNot Nothing Then
            strReturn = BaseArgument.toXML
            If Not strArgument.Contains(strReturn) Then
                strArgument = strArgument + strReturn
            End If
        End If
        For Each oArgument As clsFirmwareParameterGeneric In _lstArguments
            ' Must run before the argument is serialized so that its detail records carry the
            ' base's IDs in the XML.
            initParameterSetDetail(BaseArgument, oArgument)
            strReturn = oArgument.getXMLString(strArgument)
            Select Case oArgument.Relationtype
                Case Else

            End Select
            If Not strArgument.Contains(strReturn) Then
                strArgument = strArgument + strReturn
            End If
        Next
        Return strArgument
    End Function
    ''' <summary>
    ''' Mutates the argument's detail records in place. PC mappings take the base's PC common ID,
    ''' firmware mappings take its firmware common ID, and other mapping types are left unchanged.
    ''' </summary>
    Private Sub initParameterSetDetail(BaseArgument As clsFirmwareParameterGeneric, oArgument As clsFirmwareParameterGeneric)
        For Each oPSD As clsParameterSetDetail In oArgument.ParameterSetDetailList3D
            If oPSD.MappingType = enMappingtype.PCParameter Then
                oPSD.FK_Parameter_defID = BaseArgument.PCParameterCommonID
            ElseIf oPSD.MappingType = enMappingtype.FWParameter Then
                oPSD.FK_F_ParameterID = BaseArgument.FWParameterCommonID
            End If
        Next
    End Sub

End Class
End Namespace
