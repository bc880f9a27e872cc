Option Explicit On
Option Strict On

Imports System
Imports System.ComponentModel
Namespace GarroVik.Communication

    ''' <summary>
    ''' Provides a description attribute for items that shall be displayed within a user interface
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always) > _
    Public Class DynamicMotionFaultDescriptionAttribute
        Inherits System.Attribute
        'Fault description texts for the different slave controllers DMUIB and DMUIC

        Private _DescriptionDMUIC As String
        Private _DescriptionDMUIB As String

        ''' <summary>
        ''' Order is DMUIC first, then DMUIB; swapped arguments still compile and show the other
        ''' controller's text. No value is checked, so Nothing is kept.
        ''' </summary>
        Public Sub New(ByVal sDescriptionDMUIC As String, ByVal sDescriptionDMUIB As String)
            Me.DescriptionDMUIC = sDescriptionDMUIC
            Me.DescriptionDMUIB = sDescriptionDMUIB
        End Sub

        ''' <summary>
        ''' Writable, so a named argument in the attribute usage can override the constructor value.
        ''' </summary>
        Property DescriptionDMUIC() As String
            Get
                Return (_DescriptionDMUIC)
            End Get
            Set(ByVal Value As String)
                _DescriptionDMUIC = Value
            End Set
        End Property

        Property DescriptionDMUIB() As String
            Get
                Return (_DescriptionDMUIB)
            End Get
            Set(ByVal Value As String)
                _DescriptionDMUIB = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Provides a description attribute for items that shall be displayed within a user interface
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Always) > _
    Public Class DMDinlineFaultDescriptionAttribute
        Inherits DynamicMotionFaultDescriptionAttribute

        ''' <summary>
        ''' Lookups by the base attribute type also find this type, so code that separates inline
        ''' drive faults must test for this type.
        ''' </summary>
        Public Sub New(ByVal sDescriptionDMUIC As String, ByVal sDescriptionDMUIB As String)
            MyBase.New(sDescriptionDMUIC, sDescriptionDMUIB)
        End Sub
    End Class
End Namespace
