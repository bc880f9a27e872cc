' Serves as the abstract base for the drawable shapes, holding color, pen width, pen, selection
' state, optional text, a tag and an ID, plus overridable hooks for drawing, hit testing, moving
' and serialization that return neutral values until a derived class replaces them. Derived
' constructors call Initialize to pick up the shared last-used color and pen width, while the
' Selected setter swaps Color and DrawingPen between the selected and unselected pairs and raises
' EventToolObjectSelectionChanged on a real change. DrawTracker draws handle squares through
' HandleCount and GetHandle, and SaveToStream and LoadFromStream write and read the same numbered
' entries.
#Region " Imports "

Imports System
Imports System.Diagnostics
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Runtime.Serialization

#End Region

Namespace EnhancedDrawingArea

Public MustInherit Class clsDrawObject

#Region " Events "

    Friend Event EventToolObjectSelectionChanged(ByVal oDrawingObject As clsDrawObject, ByVal bSelected As Boolean)

#End Region

#Region " Variables "

    Private bSelected As Boolean
    Private oColor As Color
    Private oDrawingPen As Pen

    Private oSelectedColor As Color = Color.Blue
    Private oUnSelectedColor As Color = Color.Black
    ''' <summary>
    ''' Both pens stay Nothing until assigned, so selecting or deselecting an object with no pens
    ''' set clears DrawingPen.
    ''' </summary>
    Private oSelectedPen As Pen
    Private oUnSelectedPen As Pen

    Private iPenWidth As Integer
    Private iID As Integer

    ' Serialization entries:
    Private Const sEntryColor As String = "Color"
    ''' <summary>
    ''' Used with sEntryColor as key prefixes; each shape's entries get its order number appended,
    ''' such as PenWidth3.
    ''' </summary>
    Private Const sEntryPenWidth As String = "PenWidth"

    ' Text:
    Private bDrawAText As Boolean = False 'requires a public property
    Private sDrawTextString As String = "" 'has to be a public property
    Private oDrawTextFont As New Font("Tahoma", 8, FontStyle.Regular, GraphicsUnit.Point, 0) 'has to be a public property

    Private oTag As Object

    ''' <summary>
    ''' Shared across all instances: changing these affects objects whose Initialize runs
    ''' afterwards, not the values already stored in existing objects.
    ''' </summary>
    Private Shared oLastUsedColor As Color = Color.Black
    Private Shared iLastUsedPenWidth As Integer = 1

#End Region

#Region " Constructor "

    Sub New()
        ' The ID starts as this instance's hash code; FillDrawObjectFields copies it to clones and
        ' LoadFromStream replaces it with a fresh one.
        ID = GetHashCode()
    End Sub

    ''' <summary>
    ''' Derived constructors call this after setting their geometry, so any Color or PenWidth
    ''' assigned earlier in the constructor is overwritten.
    ''' </summary>
    Protected Sub Initialize()
        Me.Color = LastUsedColor
        Me.PenWidth = LastUsedPenWidth
    End Sub

#End Region

#Region " Properties "

    Public Property SelectedColor() As Color
        Get
            Return oSelectedColor
        End Get
        Set(ByVal value As Color)
            oSelectedColor = value
        End Set
    End Property

    Public Property SelectedPen() As Pen
        Get
            Return oSelectedPen
        End Get
        Set(ByVal value As Pen)
            oSelectedPen = value
        End Set
    End Property

    Public Property UnSelectedColor() As Color
        Get
            Return oUnSelectedColor
        End Get
        Set(ByVal value As Color)
            oUnSelectedColor = value
        End Set
    End Property

    Public Property UnSelectedPen() As Pen
        Get
            Return oUnSelectedPen
        End Get
        Set(ByVal value As Pen)
            oUnSelectedPen = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the common fields into a freshly made clone; Selected is set first because its setter
    ''' overwrites Color, so assigning Color afterwards keeps the source color. Selection colors,
    ''' pens and text are not copied here.
    ''' </summary>
    Protected Sub FillDrawObjectFields(ByVal oDrawObject As clsDrawObject)
        oDrawObject.Selected = Me.Selected
        oDrawObject.Color = Me.Color
        oDrawObject.PenWidth = Me.PenWidth
        oDrawObject.ID = Me.ID
        oDrawObject.Tag = Me.Tag
    End Sub

    Public Property ID() As Integer
        Get
            Return iID
        End Get
        Set(ByVal value As Integer)
            iID = value
        End Set
    End Property

    Public Property DrawAText() As Boolean
        Get
            Return bDrawAText
        End Get
        Set(ByVal value As Boolean)
            bDrawAText = value
        End Set
    End Property

    Public Property DrawTextString() As String
        Get
            Return sDrawTextString
        End Get
        Set(ByVal value As String)
            sDrawTextString = value
        End Set
    End Property

    Public Property DrawTextFont() As Font
        Get
            Return oDrawTextFont
        End Get
        Set(ByVal value As Font)
            oDrawTextFont = value
        End Set
    End Property

    Public Property Tag() As Object
        Get
            Return oTag
        End Get
        Set(value As Object)
            oTag = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return Me.bSelected
        End Get
        Set(ByVal value As Boolean)
            Dim oPrevValue As Boolean
            oPrevValue = Me.bSelected
            Me.bSelected = value

            ' Color and DrawingPen are reassigned on every set, even when the value is unchanged,
            ' so setting Selected discards any custom Color or DrawingPen.
            If Me.bSelected = False Then
                Me.Color = UnSelectedColor
                Me.DrawingPen = Me.UnSelectedPen
            Else
                Me.Color = SelectedColor
                Me.DrawingPen = Me.SelectedPen
            End If

            ' The event fires only on a real change: setting True twice raises it once.
            If oPrevValue <> Me.bSelected Then
                RaiseEvent EventToolObjectSelectionChanged(Me, Me.bSelected)
            End If
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return Me.oColor
        End Get
        Set(ByVal value As Color)
            Me.oColor = value
        End Set
    End Property

    Public Property DrawingPen() As Pen
        Get
            Return Me.oDrawingPen
        End Get
        Set(ByVal value As Pen)
            Me.oDrawingPen = value
        End Set
    End Property

    Public Property PenWidth() As Integer
        Get
            Return Me.iPenWidth
        End Get
        Set(ByVal value As Integer)
            Me.iPenWidth = value
        End Set
    End Property

    ''' <summary>
    ''' Zero here, so DrawTracker draws no handles unless a derived class reports a count.
    ''' </summary>
    Public Overridable ReadOnly Property HandleCount() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Shared Property LastUsedColor() As Color
        Get
            Return oLastUsedColor
        End Get
        Set(ByVal value As Color)
            oLastUsedColor = value
        End Set
    End Property

    Public Shared Property LastUsedPenWidth() As Integer
        Get
            Return iLastUsedPenWidth
        End Get
        Set(ByVal value As Integer)
            iLastUsedPenWidth = value
        End Set
    End Property

#End Region

#Region " Methods "

#Region " Methods --- Drawings "

    Public Overridable Sub Draw(ByVal g As Graphics)
    End Sub

    Public Overridable Function GetHandle(ByVal iHandleNumber As Integer) As Point
        Return New Point(0, 0)
    End Function

    Public Overridable Function GetHandleRectangle(ByVal iHandleNumber As Integer) As Rectangle
        Dim ptHandle As Point
        ptHandle = Me.GetHandle(iHandleNumber)

        ' A 7x7 square centered on the handle: a handle at (10, 20) gives X=7, Y=17 and covers 7
        ' through 13 horizontally.
        Return New Rectangle(ptHandle.X - 3, ptHandle.Y - 3, 7, 7)
    End Function

    Public Overridable Sub DrawTracker(ByVal g As Graphics)
        If Me.Selected = True Then
            Dim brush As New SolidBrush(Color.Black)
            ' Handles are numbered from 1 to HandleCount, so GetHandle and GetHandleRectangle
            ' overrides must accept that range.
            For i As Integer = 1 To Me.HandleCount
                g.FillRectangle(brush, Me.GetHandleRectangle(i))
            Next
            brush.Dispose()
        End If
    End Sub

#End Region

#Region " Methods --- Hit Testings "

    Public Overridable Function HitTest(ByVal ptPoint As Point) As Integer
        ' Pure virtual function defined in derived classes

        Return -1
    End Function

    Protected Overridable Function PointInObject(ByVal point As Point) As Boolean
        ' Pure virtual function defined in derived class
        Return False
    End Function

    Public Overridable Function GetHandleCursor(ByVal iHandleNumber As Integer) As Cursor
        ' Pure virtual function defined in derived class
        ' Returns mouse cursors for resizing

        Return Cursors.Default
    End Function

    Public Overridable Function IntersectsWith(ByVal oRectangle As Rectangle) As Boolean
        Return False
    End Function

#End Region

#Region " Methods --- Moving/Resizing Functions "

    Public Overridable Sub Move(ByVal deltaX As Integer, ByVal deltaY As Integer)
        ' Pure virtual function defined in derived classes
    End Sub

    Public Overridable Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
        ' Pure virtual function defined in derived classes
    End Sub

    Public Overridable Sub MoveHandleTo(ByVal oPoint As Point, ByVal iHandleNumber As Integer)
        ' Pure virtual function defined in derived classes
    End Sub

    Public Overridable Sub MoveHandleTo(ByVal iPixel As Integer, ByVal oDirection As EnhancedDrawingArea.EnMoveDirection, oPoint As EnhancedDrawingArea.EnPoint)
        ' Pure virtual function defined in derived classes
    End Sub

    Public Overridable Sub Normalize()
        ' Pure virtual function defined in derived classes
    End Sub

#End Region

#Region " Methods --- Serialization/Deserialization Functions "

    Public Overridable Sub SaveToStream(ByVal oSerInfo As SerializationInfo, ByVal iOrderNumber As Integer)
        ' Keys are built with the invariant culture so they read back identically whatever the
        ' current culture; order number 3 gives Color3 and PenWidth3. Color is stored as a 32-bit
        ' ARGB value.
        oSerInfo.AddValue(String.Format(CultureInfo.InvariantCulture, "{0}{1}", sEntryColor, iOrderNumber), Me.Color.ToArgb)
        oSerInfo.AddValue(String.Format(CultureInfo.InvariantCulture, "{0}{1}", sEntryPenWidth, iOrderNumber), Me.PenWidth)
    End Sub

    Public Overridable Sub LoadFromStream(ByVal oSerInfo As SerializationInfo, ByVal iOrderNumber As Integer)
        Dim iArgbColor As Integer

        ' Must be called with the same order number used in SaveToStream; a missing key makes
        ' GetInt32 throw.
        iArgbColor = oSerInfo.GetInt32(String.Format(CultureInfo.InvariantCulture, "{0}{1}", sEntryColor, iOrderNumber))
        ' FromArgb restores the ARGB value but not a named color, so a saved Color.Red comes back
        ' with equal ARGB yet unequal under Color's equality.
        Me.Color = Color.FromArgb(iArgbColor)
        Me.PenWidth = oSerInfo.GetInt32(String.Format(CultureInfo.InvariantCulture, "{0}{1}", sEntryPenWidth, iOrderNumber))
        ' The ID is not stored, so a loaded object gets its own hash code as a new ID.
        ID = GetHashCode()
    End Sub

#End Region


    Public Overridable ReadOnly Property Top() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property Left() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property Bottom() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property Right() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Derived from the edge properties; with Left 10 and Right 50 it gives 40, and with the base's
    ''' zero edges it gives 0.
    ''' </summary>
    Public Overridable ReadOnly Property Width() As Integer
        Get
            Return Me.Right - Me.Left
        End Get
    End Property

    Public Overridable ReadOnly Property Height() As Integer
        Get
            Return Me.Bottom - Me.Top
        End Get
    End Property

    ''' <summary>
    ''' Writes the type name, selection state and ID to the Trace listeners.
    ''' </summary>
    Public Overridable Sub Dump()
        Trace.WriteLine(Me.[GetType]().Name)
        Trace.WriteLine("Selected = " + Me.Selected.ToString(CultureInfo.InvariantCulture) + " ID = " + Me.ID.ToString(CultureInfo.InvariantCulture))
    End Sub

#End Region

#Region " Methods      Must Be Overriden in Derived "

    ''' <summary>
    ''' Each derived shape must build its own copy; the ellipse's Clone uses FillDrawObjectFields
    ''' for the shared part.
    ''' </summary>
    Public MustOverride Function Clone() As clsDrawObject

#End Region

End Class

End Namespace
