' Attribute that attaches a free-text description to a code element; the ErrorCode property in
' clsVisibleFaultsLogicDrive reads it from enum members to produce a display code.
Imports System.ComponentModel


Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Class FaultDescriptionAttribute
    Inherits System.Attribute

#Region " Local Fields "

    Private _Description As String

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal sDescription As String)
        ' The value is not checked, so a Nothing argument is stored as is.
        Me.Description = sDescription
    End Sub

#End Region

#Region " Properties "

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

#End Region

End Class
End Namespace
