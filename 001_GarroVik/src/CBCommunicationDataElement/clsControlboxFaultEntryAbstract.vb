Namespace CBCommunicationDataElement

    ''' <summary>
    ''' Base of the controlbox fault tables written against the earlier hook names
    ''' (clsControlboxFaultEntryData, clsControlboxFaultEntryDataLOGICDrive). Each hook of the fault
    ''' entry base is served by the hook of the same meaning here. These tables have no CSV layout,
    ''' no header enum and no display text.
    ''' </summary>
    Public MustInherit Class clsControlboxFaultEntryAbstract
        Inherits clsFaultEntryAbstract

        ''' <summary>
        ''' Derived tables implement these five hooks. Each base override below only forwards to one
        ''' of them, so the base keeps its own calling order.
        ''' </summary>
        Protected MustOverride Sub createFaultEntryDataBaseElementSize()
        Protected MustOverride Sub createFaultEntryDataDetailElementSnapshotAssignment()
        Protected MustOverride Sub createFaultEntryDataBaseElementPattern()
        Protected MustOverride Sub createFaultEntrySnapshotPattern()
        Protected MustOverride Function getControlboxFaultEntryDiagElementPattern(oVersion As Version, intFaultEntryFaultNumber As Integer, intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean) As String

        Protected Overrides Sub createBaseElementSize()
            createFaultEntryDataBaseElementSize()
        End Sub

        Protected Overrides Sub createDetailElementSnapshotAssignment()
            createFaultEntryDataDetailElementSnapshotAssignment()
        End Sub

        Protected Overrides Sub createBaseElementPattern()
            createFaultEntryDataBaseElementPattern()
        End Sub

        Protected Overrides Sub createSnapshotPattern()
            createFaultEntrySnapshotPattern()
        End Sub

        ''' <summary>
        ''' The narrower hook has no snapshot number or replace delegate, so iSnapshotNumber keeps
        ''' the caller's value and dFullReplaceDelegate is left as passed, Nothing by default.
        ''' </summary>
        Protected Overrides Function getDiagElementPattern(oVersion As Version, intFaultNumber As Integer, intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean, ByRef iSnapshotNumber As Integer, Optional ByRef dFullReplaceDelegate As Func(Of Byte(), String) = Nothing) As String
            Return getControlboxFaultEntryDiagElementPattern(oVersion, intFaultNumber, intFaultEntryLength, bFaultEntryDefined)
        End Function

        Public Overrides ReadOnly Property FaultElementHeader As List(Of System.Enum)
            Get
                ' A new empty list is built on every read, so a caller that adds to it changes
                ' nothing shared with later reads.
                Return New List(Of System.Enum)
            End Get
        End Property

        Public Overrides Function getDisplayText(oVersion As Version, intFaultNumber As Integer) As String
            ' The result is the same empty string for every version and fault number.
            Return ""
        End Function

        Public Overrides Function getCSVDataElementPattern(oFEET As Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase.enFaultEntryElementType, oVersion As Version, intFaultNumber As Integer, ByRef bCSVPatternSupported As Boolean, ByRef bFaultEntryDefined As Boolean) As Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))
            ' Both ByRef flags are set to False on every call, whatever values the caller passed
            ' in.
            bCSVPatternSupported = False
            bFaultEntryDefined = False
            ' The result holds an empty dictionary and a Nothing converter. Callers must check
            ' bCSVPatternSupported before invoking Item2, or the call fails on Nothing.
            Return New Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))(New Dictionary(Of System.Enum, String), Nothing)
        End Function

    End Class
End Namespace
