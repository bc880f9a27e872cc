Namespace EnhancedDrawingArea
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class EnhancedDrawingArea
    Inherits System.Windows.Forms.UserControl

#Region " Designer generated Code "

    Overloads Sub Dispose()

        ' Do not change this code.  Put cleanup code in
        ' the overrides dispose(Boolean) below.
        System.GC.SuppressFinalize(Me)
        Dispose(True)

    End Sub

    Private bDisposed As Boolean = False
    Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not (Me.bDisposed) Then
                If (disposing) Then
                    RemoveHandler Me.EventToolObjectSizing, AddressOf Me.OnEventToolObjectSizing
                    RemoveHandler Me.EventToolObjectSized, AddressOf Me.OnEventToolObjectSized
                    RemoveHandler Me.EventToolObjectMoving, AddressOf Me.OnEventToolObjectMoving
                    RemoveHandler Me.EventToolObjectMoved, AddressOf Me.OnEventToolObjectMoved
                    RemoveHandler Me.EventToolObjectUserSelected, AddressOf Me.OnEventToolObjectUserSelected
                    ' Dispose all controls:
                    For Each oControl As Control In Me.Controls
                        oControl.Dispose()
                    Next
                    ' Dispose other components/unmanaged resources:
                    If (Not components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            End If
        Finally
            ' Always set disposed to true:
            Me.bDisposed = True
            ' Call Dispose for the base object:
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Component-Deklaration
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ' 
        ' DrawingArea
        '
        Me.SuspendLayout()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "DrawingArea"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

End Namespace
