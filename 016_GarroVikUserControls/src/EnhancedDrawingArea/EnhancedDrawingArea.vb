' Implements a Windows Forms drawing surface that holds a list of shape objects, sends mouse input
' to the active drawing tool, and paints the list over a solid background. Initialize must run
' before the control is used. It creates the object list, an undo manager bound to that list, and
' one tool object per tool type, stored in an array indexed by the tool enum. Events from the
' object list and from the pointer tool are raised again as the control's own events, so the host
' form listens to one source. Move and resize helpers clamp pixel steps so selected objects stay
' inside the control. The right-click menu borrows its items from the owner form's menu and hands
' them back when it closes.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace EnhancedDrawingArea
Partial Public Class EnhancedDrawingArea

#Region "Declarations"

    ''' <summary>
    ''' The numeric values double as indices into oTools, so a new tool needs its own value below
    ''' NumberOfDrawTools and a matching array slot filled in Initialize.
    ''' </summary>
    Public Enum DrawToolType
        Pointer = 0
        Rectangle = 1
        Ellipse = 2
        Line = 3
        Polygon = 4
        NumberOfDrawTools = 5
    End Enum 'DrawToolType

    ''' <summary>
    ''' Chooses which end of an object's bounds a resize acts on: the start side (left or top edge)
    ''' or the end side (right or bottom edge).
    ''' </summary>
    Public Enum EnPoint
        StartpointLeft = 0
        EndpointRight = 1
    End Enum


    ''' <summary>
    ''' Direction for the step-wise move and resize helpers; Left and Up become negative offsets and
    ''' Right and Down positive ones.
    ''' </summary>
    Public Enum EnMoveDirection
        Left = 0
        Right = 1
        Up = 2
        Down = 3
    End Enum

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below rebind automatically whenever GraphicsList
    ''' is assigned a new list.
    ''' </summary>
    Dim WithEvents LstGraphicsList As clsGraphList
    Private oActiveTool As DrawToolType
    ''' <summary>
    ''' One tool instance per DrawToolType value, filled by Initialize; the mouse handlers test this
    ''' array for Nothing, so mouse input is ignored until Initialize has run.
    ''' </summary>
    Private oTools() As clsDrawTool
    Private oForm As IForm
    Private oContextMenu As ContextMenuStrip
    ''' <summary>
    ''' Created in Initialize against the list current at that time; if GraphicsList is replaced
    ''' later, the undo manager still refers to the earlier list.
    ''' </summary>
    Private oUndoManager As clsUndoManager


#End Region

#Region "Events"

    Public Event EventToolObjectSelectionChanged(ByVal oDrawingObject As clsDrawObject, ByVal bSelected As Boolean)
    Public Event EventToolObjectUserSelected(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectAdded(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectAddSizing(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectAddSizedAdded(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectSizing(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectSized(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectMoving(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectMoved(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectRemoved(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectAllRemoved()

#End Region

#Region "Initialization and Disposing"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must be called once, with the hosting form, before the control gets mouse or paint traffic,
    ''' because the tools, list and undo manager exist only after this call.
    ''' </summary>
    Public Sub Initialize(ByVal owner As IForm)
        ' User painting, painting only in WM_PAINT and optimized double buffering together keep
        ' all drawing inside DrawArea_Paint and avoid flicker when Refresh is called often during
        ' drags.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Me.Owner = owner
        Me.ActiveTool = DrawToolType.Pointer
        ' Assigning through the property stores the list in the WithEvents field, which connects
        ' the list event handlers in the Events region.
        Me.GraphicsList = New clsGraphList()
        oUndoManager = New clsUndoManager(Me.GraphicsList)
        ' ReDim with upper bound 5 gives six slots, indices 0 to 5; only indices 0 to 4 are filled
        ' below.
        ReDim oTools(5)
        Dim oTool As clsToolPointer

        ' Only the pointer tool's move and size events are wired here, so dragging or resizing an
        ' existing object is reported through the control's own events; the shape tools are not
        ' wired in this method.
        oTool = New clsToolPointer()
        AddHandler oTool.EventToolObjectSizing, AddressOf Me.OnEventToolObjectSizing
        AddHandler oTool.EventToolObjectSized, AddressOf Me.OnEventToolObjectSized
        AddHandler oTool.EventToolObjectMoving, AddressOf Me.OnEventToolObjectMoving
        AddHandler oTool.EventToolObjectMoved, AddressOf Me.OnEventToolObjectMoved
        AddHandler oTool.EventToolObjectUserSelected, AddressOf Me.OnEventToolObjectUserSelected
        oTools(DrawToolType.Pointer) = oTool
        oTools(DrawToolType.Rectangle) = New clsToolRectangle()
        oTools(DrawToolType.Ellipse) = New clsToolEllipse()
        oTools(DrawToolType.Line) = New clsToolLine()
        oTools(DrawToolType.Polygon) = New clsToolPolygon()
    End Sub

    Protected Overrides Sub Finalize()
        ' Do not re-create Dispose clean-up code here.
        ' Calling Dispose(False) is optimal in terms of
        ' readability and maintainability.
        Dispose(False)
        MyBase.Finalize()
    End Sub

#End Region

#Region "Properties"


    ''' <summary>
    ''' The Description and Category attributes place these settings in a shared group in the
    ''' designer's property grid; the setters only store the value and repaint nothing.
    ''' </summary>
    <Description("Owner")> _
    <Category("UserDefined Settings")> _
    Public Property Owner() As IForm
        Get
            Return oForm
        End Get
        Set(ByVal Value As IForm)
            oForm = Value
        End Set
    End Property

    <Description("ActiveTool")> _
    <Category("UserDefined Settings")> _
    Public Property ActiveTool() As DrawToolType
        Get
            Return oActiveTool
        End Get
        Set(ByVal Value As DrawToolType)
            oActiveTool = Value
        End Set
    End Property

    ''' <summary>
    ''' Base colour that AddNewObject applies to each object it adds.
    ''' </summary>
    Dim oDrawColor As Color = Color.Red

    <Description("DrawColor")> _
    <Category("UserDefined Settings")> _
    Public Property DrawColor() As Color
        Get
            Return oDrawColor
        End Get
        Set(ByVal Value As Color)
            oDrawColor = Value
        End Set
    End Property


    Dim oDrawingPenType As clsDrawingPens.PenType = clsDrawingPens.PenType.Generic
    <Description("DrawingPenType")> _
    <Category("UserDefined Settings")> _
    Public Property DrawingPenType() As clsDrawingPens.PenType
        Get
            Return oDrawingPenType
        End Get
        Set(ByVal Value As clsDrawingPens.PenType)
            oDrawingPenType = Value
        End Set
    End Property


    Dim oSelectedColor As Color = Color.Blue

    <Description("SelectedColor")> _
    <Category("UserDefined Settings")> _
    Public Property SelectedColor() As Color
        Get
            Return oSelectedColor
        End Get
        Set(ByVal Value As Color)
            oSelectedColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The UserAdding colours and pen types below are what AddNewObject stamps onto a newly added
    ''' object, kept apart from the general selected and unselected settings.
    ''' </summary>
    Dim oUserAddingSelectedColor As Color = Color.Blue

    <Description("UserAddingSelectedColor")> _
    <Category("UserDefined Settings")> _
    Public Property UserAddingSelectedColor() As Color
        Get
            Return oUserAddingSelectedColor
        End Get
        Set(ByVal Value As Color)
            oUserAddingSelectedColor = Value
        End Set
    End Property

    Dim oSelectedPenType As clsDrawingPens.PenType = clsDrawingPens.PenType.RedDotDashPen
    <Description("SelectedPenType")> _
    <Category("UserDefined Settings")> _
    Public Property SelectedPenType() As clsDrawingPens.PenType
        Get
            Return oSelectedPenType
        End Get
        Set(ByVal Value As clsDrawingPens.PenType)
            oSelectedPenType = Value
        End Set
    End Property

    Dim oUserAddingSelectedPenType As clsDrawingPens.PenType = clsDrawingPens.PenType.Generic
    <Description("UserAddingSelectedPenType")> _
    <Category("UserDefined Settings")> _
    Public Property UserAddingSelectedPenType() As clsDrawingPens.PenType
        Get
            Return oUserAddingSelectedPenType
        End Get
        Set(ByVal Value As clsDrawingPens.PenType)
            oUserAddingSelectedPenType = Value
        End Set
    End Property

    Dim oUnSelectedColor As Color = Color.Black

    <Description("UnSelectedColor")> _
    <Category("UserDefined Settings")> _
    Public Property UnSelectedColor() As Color
        Get
            Return oUnSelectedColor
        End Get
        Set(ByVal Value As Color)
            oUnSelectedColor = Value
        End Set
    End Property

    Dim oUserAddingUnSelectedColor As Color = Color.Black

    <Description("UserAddingUnSelectedColor")> _
    <Category("UserDefined Settings")> _
    Public Property UserAddingUnSelectedColor() As Color
        Get
            Return oUserAddingUnSelectedColor
        End Get
        Set(ByVal Value As Color)
            oUserAddingUnSelectedColor = Value
        End Set
    End Property


    Dim oUnSelectedPenType As clsDrawingPens.PenType = clsDrawingPens.PenType.RedDottedPen
    <Description("UnSelectedPenType")> _
    <Category("UserDefined Settings")> _
    Public Property UnSelectedPenType() As clsDrawingPens.PenType
        Get
            Return oUnSelectedPenType
        End Get
        Set(ByVal Value As clsDrawingPens.PenType)
            oUnSelectedPenType = Value
        End Set
    End Property

    Dim oUserAddingUnSelectedPenType As clsDrawingPens.PenType = clsDrawingPens.PenType.Generic
    <Description("UserAddingUnSelectedPenType")> _
    <Category("UserDefined Settings")> _
    Public Property UserAddingUnSelectedPenType() As clsDrawingPens.PenType
        Get
            Return oUserAddingUnSelectedPenType
        End Get
        Set(ByVal Value As clsDrawingPens.PenType)
            oUserAddingUnSelectedPenType = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property GraphicsList() As clsGraphList
        Get
            Return LstGraphicsList
        End Get
        Set(ByVal Value As clsGraphList)
            LstGraphicsList = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports False before Initialize has created the undo manager, so a menu can query it safely
    ''' during form setup.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property CanUndo() As Boolean
        Get
            If (oUndoManager IsNot Nothing) Then
                Return oUndoManager.CanUndo
            Else
                Return False
            End If
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property CanRedo() As Boolean
        Get
            If (oUndoManager IsNot Nothing) Then
                Return oUndoManager.CanRedo
            Else
                Return False
            End If
        End Get
    End Property

    Dim bLimitObjectsToDrawingArea As Boolean = True
    <Description("LimitObjectsToDrawingArea")> _
    <Category("UserDefined Settings")> _
    Public Property LimitObjectsToDrawingArea() As Boolean
        Get
            Return bLimitObjectsToDrawingArea
        End Get
        Set(ByVal Value As Boolean)
            bLimitObjectsToDrawingArea = Value
        End Set
    End Property

    ''' <summary>
    ''' Clamps a point to the range 0 to Width and 0 to Height when limiting is on. For example,
    ''' with Width 400 and Height 300, the point (450, -5) becomes (400, 0). The upper bound is
    ''' inclusive, so a point may sit exactly on the right or bottom edge.
    ''' </summary>
    Public Function GetLimitedDrawingAreaPoint(ByVal oPoint As Point) As Point
        If (Me.LimitObjectsToDrawingArea) Then
            If (oPoint.X > Me.Width) Then
                oPoint.X = Me.Width
            ElseIf (oPoint.X < 0) Then
                oPoint.X = 0
            End If
            If (oPoint.Y > Me.Height) Then
                oPoint.Y = Me.Height
            ElseIf (oPoint.Y < 0) Then
                oPoint.Y = 0
            End If
        End If
        Return oPoint
    End Function

    ''' <summary>
    ''' Shrinks a horizontal offset so the object's bounds stay inside the control. With Width 500,
    ''' o.Right 480 and dx 30, dx becomes 20. Only one side is checked per call, so an object wider
    ''' than the control is not fully handled.
    ''' </summary>
    Public Function GetLimitedDX(ByVal o As clsDrawObject, ByVal dx As Integer) As Integer
        If (Me.LimitObjectsToDrawingArea) Then
            If (o.Right + dx > Me.Width) Then
                dx = Me.Width - o.Right
            ElseIf (o.Left + dx < 0) Then
                dx = -o.Left
            End If
        End If
        Return dx
    End Function

    ''' <summary>
    ''' Vertical version of GetLimitedDX. With o.Top 12 and dy -20, dy becomes -12, so the top edge
    ''' stops at 0.
    ''' </summary>
    Public Function GetLimitedDY(ByVal o As clsDrawObject, ByVal dy As Integer) As Integer
        If (Me.LimitObjectsToDrawingArea) Then
            If (o.Bottom + dy > Me.Height) Then
                dy = Me.Height - o.Bottom
            ElseIf (o.Top + dy < 0) Then
                dy = -o.Top
            End If
        End If
        Return dy
    End Function

    ''' <summary>
    ''' Walks every selected object and lowers iPixels to the smallest allowance any of them has, so
    ''' the whole selection moves as a unit. For example, moving Left by 5 with objects whose Left
    ''' is 3 and 10 gives 3. The result can drop to 0 when an object already touches the edge, and
    ''' this check runs whatever LimitObjectsToDrawingArea is set to.
    ''' </summary>
    Public Function GetLimitedDrawingAreaMovePixel(ByVal oDir As EnMoveDirection, ByVal iPixels As Integer) As Integer
        For Each o As clsDrawObject In Me.GraphicsList.Selection
            Select Case oDir
                Case EnMoveDirection.Left
                    If (o.Left - iPixels) < 0 Then iPixels = Math.Min(o.Left, iPixels)
                Case EnMoveDirection.Right
                    If (o.Right + iPixels) > Me.Width Then iPixels = Math.Min(Me.Width - o.Right, iPixels)
                Case EnMoveDirection.Up
                    If (o.Top - iPixels) < 0 Then iPixels = Math.Min(o.Top, iPixels)
                Case EnMoveDirection.Down
                    If (o.Bottom + iPixels) > Me.Height Then iPixels = Math.Min(Me.Height - o.Bottom, iPixels)
            End Select
        Next
        Return iPixels
    End Function

    ''' <summary>
    ''' Clamps a resize step for the whole selection. Moving the start edge inward, or the end edge
    ''' inward, is capped so at least one pixel of width or height remains. Moving an edge outward
    ''' is capped at the control border. For example, with Left 10 and Right 15, moving the start
    ''' edge Right by 10 gives min(15 - 10 - 1, 10) = 4.
    ''' </summary>
    Public Function GetLimitedDrawingAreaSizePixel(ByVal oDir As EnMoveDirection, ByVal oPoint As EnPoint, ByVal iPixels As Integer) As Integer
        For Each o As clsDrawObject In Me.GraphicsList.Selection
            Select Case oPoint
                Case EnPoint.StartpointLeft
                    Select Case oDir
                        Case EnMoveDirection.Left
                            If (o.Left - iPixels) < 0 Then iPixels = Math.Min(o.Left, iPixels)
                        Case EnMoveDirection.Right
                            If (o.Left + iPixels) >= o.Right Then iPixels = Math.Min(o.Right - o.Left - 1, iPixels)
                        Case EnMoveDirection.Up
                            If (o.Top - iPixels) < 0 Then iPixels = Math.Min(o.Top, iPixels)
                        Case EnMoveDirection.Down
                            If (o.Top + iPixels) >= o.Bottom Then iPixels = Math.Min(o.Bottom - o.Top - 1, iPixels)
                    End Select
                Case EnPoint.EndpointRight
                    Select Case oDir
                        Case EnMoveDirection.Left
                            If (o.Right - iPixels) <= o.Left Then iPixels = Math.Min(o.Right - o.Left - 1, iPixels)
                        Case EnMoveDirection.Right
                            If (o.Right + iPixels) > Me.Width Then iPixels = Math.Min(Me.Width - o.Right, iPixels)
                        Case EnMoveDirection.Up
                            If (o.Bottom - iPixels) <= o.Top Then iPixels = Math.Min(o.Bottom - o.Top - 1, iPixels)
                        Case EnMoveDirection.Down
                            If (o.Bottom + iPixels) > Me.Height Then iPixels = Math.Min(Me.Height - o.Bottom, iPixels)
                    End Select

            End Select
        Next

        Return iPixels
    End Function


#End Region

#Region "Public Functions for undo and redo"

    ''' <summary>
    ''' History goes to the undo manager, so calling this or ClearHistory before Initialize fails on
    ''' a Nothing reference.
    ''' </summary>
    Public Sub AddCommandToHistory(ByVal command As clsCommand)
        oUndoManager.AddCommandToHistory(command)
    End Sub

    Public Sub ClearHistory()
        oUndoManager.ClearHistory()
    End Sub

    ''' <summary>
    ''' Repaints after undo and redo because the manager changes the list directly and does not
    ''' invalidate the control.
    ''' </summary>
    Public Sub Undo()
        oUndoManager.Undo()
        Me.Refresh()
    End Sub

    Public Sub Redo()
        oUndoManager.Redo()
        Me.Refresh()
    End Sub

    Public Sub SetDirty()
    End Sub

#End Region

#Region "Public Functions for manipulation of drawing objects"

    ''' <summary>
    ''' Adds an object as the only selection. It first clears any existing selection, applies the
    ''' user-adding colours and the draw colour, and assigns pens only where the object has none, so
    ''' pens set by the caller are kept. Mouse capture is released because this is typically reached
    ''' at the end of a drag. Nothing is recorded in the undo history here.
    ''' </summary>
    Public Sub AddNewObject(ByVal o As clsDrawObject)
        GraphicsList.UnselectAll()
        o.SelectedColor = Me.UserAddingSelectedColor
        o.UnSelectedColor = Me.UserAddingUnSelectedColor
        o.Color = Me.DrawColor

        If (o.SelectedPen Is Nothing) Then
            o.SelectedPen = clsDrawingPens.SetCurrentPen(Me.UserAddingSelectedPenType)
        End If
        If (o.UnSelectedPen Is Nothing) Then
            o.UnSelectedPen = clsDrawingPens.SetCurrentPen(Me.UserAddingUnSelectedPenType)
        End If

        o.Selected = True
        GraphicsList.Add(o)
        Me.Capture = False
        Me.Refresh()
        SetDirty()
    End Sub

    Public Sub RemoveObject(ByVal o As clsDrawObject)
        GraphicsList.UnselectAll()
        GraphicsList.Remove(o)
        Me.Refresh()
        SetDirty()
    End Sub

    ''' <summary>
    ''' The delete-all command is built before the list is cleared, so its constructor sees the
    ''' objects that are about to go. It is recorded, and the control repainted, only when Clear
    ''' reports that something was removed, so clearing an empty list adds no history entry.
    ''' </summary>
    Public Sub ClearAll()
        Dim command As New clsCommandDeleteAll(Me.GraphicsList)
        If GraphicsList.Clear() Then
            SetDirty()
            Me.Refresh()
            AddCommandToHistory(command)
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as ClearAll: the command is made while the selection still exists, and it is
    ''' recorded only if DeleteSelection reports a deletion.
    ''' </summary>
    Public Sub RemoveSelectedObject()
        Dim command As New clsCommandDelete(Me.GraphicsList)
        If GraphicsList.DeleteSelection() Then
            SetDirty()
            Me.Refresh()
            AddCommandToHistory(command)
        End If
    End Sub

    Public Function GetSelectedObjects() As IEnumerable(Of clsDrawObject)
        Return GraphicsList.Selection
    End Function

    Public Function HasSelectedObjects() As Boolean
        Return GraphicsList.SelectionCount > 0
    End Function

    Public Sub SelectObject(ByVal o As clsDrawObject)
        GraphicsList.SelectObject(o)
        Me.Refresh()
    End Sub

    Public Sub SelectObjectAdd(ByVal o As clsDrawObject)
        GraphicsList.SelectObjectAdd(o)
        Me.Refresh()
    End Sub

    Public Sub SelectAllObjects()
        GraphicsList.SelectAll()
        Me.Refresh()
    End Sub

    Public Sub UnSelectAllObjects()
        GraphicsList.UnselectAll()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Front and back order is the list order used when drawing; the control repaints only when the
    ''' list reports that the order changed.
    ''' </summary>
    Public Sub MoveSelectedObjectsToFront()
        If GraphicsList.MoveSelectionToFront() Then
            SetDirty()
            Me.Refresh()
        End If
    End Sub

    Public Sub MoveSelectedObjectsToBack()
        If GraphicsList.MoveSelectionToBack() Then
            SetDirty()
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The first pass clamps iPixels against the selection and returns without moving anything once
    ''' the step is zero or negative, for example when a selected object already touches the target
    ''' edge. The second pass moves every selected object by the same clamped amount and raises a
    ''' moved event for each one.
    ''' </summary>
    Public Sub MoveSelectedObjects(ByVal oDir As EnMoveDirection, ByVal iPixels As Integer)
        For Each o As clsDrawObject In Me.GraphicsList.Selection
            iPixels = Me.GetLimitedDrawingAreaMovePixel(oDir, iPixels)
            If iPixels <= 0 Then Exit Sub
        Next

        For Each o As clsDrawObject In Me.GraphicsList.Selection
            Select Case oDir
                Case EnMoveDirection.Left
                    o.Move(-iPixels, 0)
                Case EnMoveDirection.Right
                    o.Move(iPixels, 0)
                Case EnMoveDirection.Up
                    o.Move(0, -iPixels)
                Case EnMoveDirection.Down
                    o.Move(0, iPixels)
            End Select
            RaiseEvent EventToolObjectMoved(o)
        Next
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' One-pixel step for arrow-key style nudging; the clamp inside can still reduce it to zero at
    ''' an edge.
    ''' </summary>
    Public Sub MoveSelectedObjects(ByVal oDir As EnMoveDirection)
        MoveSelectedObjects(oDir, 1)
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Clamps the step with GetLimitedDrawingAreaSizePixel, then passes a signed offset to
    ''' MoveHandleTo: negative for Left and Up, positive for Right and Down. The direction and end
    ''' are passed along so the object can tell which edge to shift.
    ''' </summary>
    Public Sub ResizeSelectedObjects(ByVal oDir As EnMoveDirection, ByVal oPoint As EnPoint, ByVal iPixels As Integer)
        For Each o As clsDrawObject In Me.GraphicsList.Selection
            iPixels = Me.GetLimitedDrawingAreaSizePixel(oDir, oPoint, iPixels)
            If iPixels <= 0 Then Exit Sub
        Next

        For Each o As clsDrawObject In Me.GraphicsList.Selection
            Select Case oDir
                Case EnMoveDirection.Left
                    o.MoveHandleTo(-iPixels, oDir, oPoint)
                Case EnMoveDirection.Right
                    o.MoveHandleTo(iPixels, oDir, oPoint)
                Case EnMoveDirection.Up
                    o.MoveHandleTo(-iPixels, oDir, oPoint)
                Case EnMoveDirection.Down
                    o.MoveHandleTo(iPixels, oDir, oPoint)
            End Select
            RaiseEvent EventToolObjectSized(o)
        Next
        Me.Refresh()
    End Sub


    Public Sub ResizeSelectedObjects(ByVal oDir As EnMoveDirection, ByVal oPoint As EnPoint)
        Me.ResizeSelectedObjects(oDir, oPoint, 1)
        Me.Refresh()
    End Sub


#End Region

#Region "Events"

    ''' <summary>
    ''' The handlers with Handles clauses relay list events; the ones without are attached to the
    ''' pointer tool in Initialize. Both paths raise the same public events.
    ''' </summary>
    Sub OnEventToolObjectUserSelected(ByVal oDrawingObject As clsDrawObject) Handles LstGraphicsList.EventToolObjectUserSelected
        RaiseEvent EventToolObjectUserSelected(oDrawingObject)
    End Sub


    Sub OnEventToolObjectSelectionChanged(ByVal oDrawingObject As clsDrawObject, ByVal bSelected As Boolean) Handles LstGraphicsList.EventToolObjectSelectionChanged
        RaiseEvent EventToolObjectSelectionChanged(oDrawingObject, bSelected)
    End Sub

    Sub OnEventToolObjectAdded(ByVal oDrawingObject As clsDrawObject) Handles LstGraphicsList.EventToolObjectAdded
        RaiseEvent EventToolObjectAdded(oDrawingObject)
    End Sub

    Sub OnEventToolObjectRemoved(ByVal oDrawingObject As clsDrawObject) Handles LstGraphicsList.EventToolObjectRemoved
        RaiseEvent EventToolObjectRemoved(oDrawingObject)
    End Sub

    Sub OnEventToolObjectSized(ByVal oDrawingObject As clsDrawObject)
        RaiseEvent EventToolObjectSized(oDrawingObject)
    End Sub

    Sub OnEventToolObjectMoved(ByVal oDrawingObject As clsDrawObject)
        RaiseEvent EventToolObjectMoved(oDrawingObject)
    End Sub

    Sub OnEventToolObjectSizing(ByVal oDrawingObject As clsDrawObject)
        RaiseEvent EventToolObjectSizing(oDrawingObject)
    End Sub

    Sub OnEventToolObjectMoving(ByVal oDrawingObject As clsDrawObject)
        RaiseEvent EventToolObjectMoving(oDrawingObject)
    End Sub

    Sub OnEventToolObjectAllRemoved() Handles LstGraphicsList.EventToolObjectAllRemoved
        RaiseEvent EventToolObjectAllRemoved()
    End Sub

#End Region

#Region "Private Functions for drawing and maschine state"

    ''' <summary>
    ''' Set while a shape tool is being dragged out, so MouseUp can tell whether a new object was
    ''' drawn; a plain pointer drag leaves it False.
    ''' </summary>
    Dim bAdding As Boolean = False
    ''' <summary>
    ''' A left click goes to the active tool, using ActiveTool as the array index; a right click
    ''' selects under the cursor and opens the context menu.
    ''' </summary>
    Private Sub DrawArea_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If (e.Button = MouseButtons.Left) AndAlso (Me.oTools IsNot Nothing) Then
            Me.oTools(ActiveTool).OnMouseDown(Me, e)
        ElseIf e.Button = MouseButtons.Right Then
            OnContextMenu(e)
        End If
    End Sub

    Private Sub DrawArea_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Moves with no button pressed also reach the tool so it can update hover feedback such as
        ' the cursor; any other button combination resets the cursor.
        If ((e.Button = MouseButtons.Left) OrElse (e.Button = Nothing)) AndAlso (Me.oTools IsNot Nothing) Then
            Me.oTools(ActiveTool).OnMouseMove(Me, e)
            If e.Button = MouseButtons.Left Then
                Select Case ActiveTool
                    ' During a left-button drag with a shape tool, the object being drawn is
                    ' reported on every move through EventToolObjectAddSizing.
                    Case DrawToolType.Rectangle, DrawToolType.Ellipse, DrawToolType.Line, DrawToolType.Polygon
                        bAdding = True
                        RaiseEvent EventToolObjectAddSizing(oTools(ActiveTool).GetCurrentObject(Me))
                    Case Else
                        bAdding = False
                End Select
            End If
        Else
            Me.Cursor = Cursors.Default
        End If


    End Sub

    Private Sub DrawArea_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If e.Button = MouseButtons.Left AndAlso (Me.oTools IsNot Nothing) Then
            Me.oTools(ActiveTool).OnMouseUp(Me, e)
            Select Case ActiveTool
                Case DrawToolType.Pointer, DrawToolType.Rectangle, DrawToolType.Ellipse, DrawToolType.Line, DrawToolType.Polygon
                    ' EventToolObjectAddSizedAdded fires only if a drag happened, so a shape-tool
                    ' click without any mouse movement does not report a finished object.
                    If bAdding Then
                        RaiseEvent EventToolObjectAddSizedAdded(oTools(ActiveTool).GetCurrentObject(Me))
                    End If
                    bAdding = False
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Fills the whole client area first, because user painting turns off the default background
    ''' erase. The list is drawn only when it exists, since paint can arrive before Initialize.
    ''' </summary>
    Private Sub DrawArea_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim bgBrush As New SolidBrush(Me.BackColor)
        ' Draw the background on which all the rectangles get drawn
        e.Graphics.FillRectangle(bgBrush, Me.ClientRectangle)
        If (LstGraphicsList IsNot Nothing) Then
            Me.GraphicsList.Draw(e.Graphics)
        End If
        bgBrush.Dispose()
    End Sub

    ''' <summary>
    ''' The first object whose HitTest returns zero is treated as the one under the cursor. Clicking
    ''' an unselected object replaces the selection with it, clicking an already selected object
    ''' keeps a multiple selection, and clicking empty space clears the selection.
    ''' </summary>
    Private Sub OnContextMenu(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim point As New Point(e.X, e.Y)
        Dim count As Integer = Me.GraphicsList.Count
        Dim found As clsDrawObject = Nothing
        For i As Integer = 0 To count - 1
            If Me.GraphicsList(i).HitTest(point) = 0 Then
                found = Me.GraphicsList(i)
                Exit For
            End If
        Next i
        If Not (found Is Nothing) Then
            If (found.Selected = False) Then
                Me.GraphicsList.UnselectAll()
            End If
            found.Selected = True
        Else
            Me.GraphicsList.UnselectAll()
        End If
        Me.Refresh()

        ' Only one context menu instance is kept; the previous one is disposed before a new one is
        ' built.
        If (oContextMenu IsNot Nothing) Then
            oContextMenu.Dispose()
        End If
        oContextMenu = New ContextMenuStrip()
        ' The owner's menu items are moved, not copied, because a ToolStripItem belongs to only
        ' one collection at a time. Walking from the last index to the first while inserting at 0
        ' keeps the original order and leaves the remaining source indices valid as items leave.
        For i As Integer = Me.Owner.ContextParent.DropDownItems.Count - 1 To 0 Step -1
            oContextMenu.Items.Insert(0, Me.Owner.ContextParent.DropDownItems(i))
        Next
        ' Converts the click from this control's coordinates to its parent's by adding the
        ' control's offset, because the menu is shown relative to the owner, which is cast to
        ' Form.
        point.X += Me.Left
        point.Y += Me.Top
        oContextMenu.Show(CType(oForm, Form), point)
        ' The owner refreshes the enabled state of the borrowed items after the selection change
        ' above.
        Me.Owner.SetStateOfControls()
        ' The Closed handler is attached after Show and returns the borrowed items to the owner's
        ' menu.
        AddHandler oContextMenu.Closed, AddressOf OnContextMenu

    End Sub


    ''' <summary>
    ''' Moves every item back into the owner's menu in its original order, using the same backward
    ''' walk with Insert(0) as when the items were borrowed.
    ''' </summary>
    Sub OnContextMenu(ByVal sender As Object, ByVal args As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        If (oContextMenu IsNot Nothing) Then
            For i As Integer = oContextMenu.Items.Count - 1 To 0 Step -1
                Me.Owner.ContextParent.DropDownItems.Insert(0, oContextMenu.Items(i))
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Contract for the hosting form: ContextParent supplies the menu item whose dropdown items are
    ''' lent to the right-click menu, and SetStateOfControls is called after each right-click
    ''' selection change.
    ''' </summary>
    Public Interface IForm
        Sub SetStateOfControls()
        Function ContextParent() As System.Windows.Forms.ToolStripMenuItem
    End Interface

End Class


End Namespace
