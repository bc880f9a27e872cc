Namespace EnhancedDrawingArea

''' <summary>
''' Undo/redo history of a drawing area's shape list.
''' </summary>
Public Class clsUndoManager

    Private oGraphList As clsGraphList
    Private lstHistory As New List(Of clsCommand)
    ' Index of the command the next Undo reverts; -1 when there is nothing to undo.
    Private iNextUndo As Integer = -1

    Public Sub New(ByVal oGraphList As clsGraphList)
        Me.oGraphList = oGraphList
    End Sub

    Public ReadOnly Property CanUndo() As Boolean
        Get
            Return iNextUndo >= 0
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean
        Get
            Return iNextUndo < lstHistory.Count - 1
        End Get
    End Property

    Public Sub ClearHistory()
        lstHistory.Clear()
        iNextUndo = -1
    End Sub

    ''' <summary>
    ''' A new command drops the commands that were undone before it.
    ''' </summary>
    Public Sub AddCommandToHistory(ByVal oCommand As clsCommand)
        If iNextUndo < lstHistory.Count - 1 Then
            lstHistory.RemoveRange(iNextUndo + 1, lstHistory.Count - iNextUndo - 1)
        End If
        lstHistory.Add(oCommand)
        iNextUndo = lstHistory.Count - 1
    End Sub

    Public Sub Undo()
        If Not CanUndo Then
            Return
        End If
        lstHistory(iNextUndo).Undo(oGraphList)
        iNextUndo -= 1
    End Sub

    Public Sub Redo()
        If Not CanRedo Then
            Return
        End If
        iNextUndo += 1
        lstHistory(iNextUndo).Redo(oGraphList)
    End Sub

End Class

End Namespace
