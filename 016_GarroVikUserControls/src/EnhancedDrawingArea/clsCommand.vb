Namespace EnhancedDrawingArea

''' <summary>
''' One undoable change of a shape list. The commands keep the shapes themselves (not copies), so a
''' shape that comes back by undo is the same object the host tagged.
''' </summary>
Public MustInherit Class clsCommand

    Public MustOverride Sub Undo(ByVal oList As clsGraphList)
    Public MustOverride Sub Redo(ByVal oList As clsGraphList)

End Class

''' <summary>
''' A shape drawn with a drawing tool.
''' </summary>
Public Class clsCommandAdd
    Inherits clsCommand

    Private oDrawObject As clsDrawObject

    Public Sub New(ByVal oDrawObject As clsDrawObject)
        Me.oDrawObject = oDrawObject
    End Sub

    Public Overrides Sub Undo(ByVal oList As clsGraphList)
        oList.Remove(oDrawObject)
    End Sub

    Public Overrides Sub Redo(ByVal oList As clsGraphList)
        oList.UnselectAll()
        oList.Add(oDrawObject)
    End Sub

End Class

''' <summary>
''' Deleting the selected shapes. Created before the deletion: it notes the selection and where
''' each shape stood.
''' </summary>
Public Class clsCommandDelete
    Inherits clsCommand

    Private lstDeleted As New List(Of KeyValuePair(Of Integer, clsDrawObject))

    Public Sub New(ByVal oList As clsGraphList)
        For i As Integer = 0 To oList.Count - 1
            If oList(i).Selected Then
                lstDeleted.Add(New KeyValuePair(Of Integer, clsDrawObject)(i, oList(i)))
            End If
        Next
    End Sub

    Public Overrides Sub Undo(ByVal oList As clsGraphList)
        oList.UnselectAll()
        ' Ascending positions, so each shape lands where it stood.
        For Each kvp As KeyValuePair(Of Integer, clsDrawObject) In lstDeleted
            oList.Insert(kvp.Key, kvp.Value)
        Next
    End Sub

    Public Overrides Sub Redo(ByVal oList As clsGraphList)
        For Each kvp As KeyValuePair(Of Integer, clsDrawObject) In lstDeleted
            oList.Remove(kvp.Value)
        Next
    End Sub

End Class

''' <summary>
''' Clearing the whole list. Created before the list is cleared.
''' </summary>
Public Class clsCommandDeleteAll
    Inherits clsCommand

    Private lstDeleted As New List(Of clsDrawObject)

    Public Sub New(ByVal oList As clsGraphList)
        For i As Integer = 0 To oList.Count - 1
            lstDeleted.Add(oList(i))
        Next
    End Sub

    Public Overrides Sub Undo(ByVal oList As clsGraphList)
        oList.UnselectAll()
        For i As Integer = 0 To lstDeleted.Count - 1
            oList.Insert(i, lstDeleted(i))
        Next
    End Sub

    Public Overrides Sub Redo(ByVal oList As clsGraphList)
        oList.Clear()
    End Sub

End Class

''' <summary>
''' Moving or resizing the selected shapes with the pointer: holds their geometry before and after.
''' </summary>
Public Class clsCommandChangeState
    Inherits clsCommand

    Private lstObjects As New List(Of clsDrawObject)
    Private lstOldState As New List(Of Object)
    Private lstNewState As New List(Of Object)

    ''' <summary>
    ''' Notes the geometry of the selected shapes before the change.
    ''' </summary>
    Public Sub New(ByVal oList As clsGraphList)
        For Each o As clsDrawObject In oList.Selection
            lstObjects.Add(o)
            lstOldState.Add(GetState(o))
        Next
    End Sub

    ''' <summary>
    ''' Notes the geometry after the change.
    ''' </summary>
    Public Sub NewState()
        lstNewState.Clear()
        For Each o As clsDrawObject In lstObjects
            lstNewState.Add(GetState(o))
        Next
    End Sub

    ''' <summary>
    ''' True when a noted shape differs from its state before the change.
    ''' </summary>
    Public ReadOnly Property Changed() As Boolean
        Get
            For i As Integer = 0 To lstObjects.Count - 1
                If Not StateEquals(lstOldState(i), GetState(lstObjects(i))) Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public Overrides Sub Undo(ByVal oList As clsGraphList)
        SetStates(lstOldState)
    End Sub

    Public Overrides Sub Redo(ByVal oList As clsGraphList)
        SetStates(lstNewState)
    End Sub

    Private Sub SetStates(ByVal lstStates As List(Of Object))
        For i As Integer = 0 To Math.Min(lstObjects.Count, lstStates.Count) - 1
            Dim oRectangle As clsDrawRectangle = TryCast(lstObjects(i), clsDrawRectangle)
            Dim oLine As clsDrawLine = TryCast(lstObjects(i), clsDrawLine)
            If oRectangle IsNot Nothing Then
                oRectangle.Rectangle = DirectCast(lstStates(i), Rectangle)
            ElseIf oLine IsNot Nothing Then
                oLine.Points.Clear()
                oLine.Points.AddRange(DirectCast(lstStates(i), Point()))
            End If
        Next
    End Sub

    Private Shared Function GetState(ByVal o As clsDrawObject) As Object
        Dim oRectangle As clsDrawRectangle = TryCast(o, clsDrawRectangle)
        Dim oLine As clsDrawLine = TryCast(o, clsDrawLine)
        If oRectangle IsNot Nothing Then
            Return oRectangle.Rectangle
        ElseIf oLine IsNot Nothing Then
            Return oLine.Points.ToArray()
        End If
        Return Nothing
    End Function

    Private Shared Function StateEquals(ByVal a As Object, ByVal b As Object) As Boolean
        If TypeOf a Is Point() AndAlso TypeOf b Is Point() Then
            Return DirectCast(a, Point()).SequenceEqual(DirectCast(b, Point()))
        End If
        Return Object.Equals(a, b)
    End Function

End Class

End Namespace
