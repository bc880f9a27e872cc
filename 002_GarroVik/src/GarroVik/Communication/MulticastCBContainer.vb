' Two thin wrappers pass a device list to MulticastCBContainerBase: one Public, one Friend for use
' inside the assembly. Each takes either ControlBox items, filtered down to those implementing
' IMulticastCBDevice, or IMulticastCBDevice items, passed on unchanged.
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq
Imports System.Timers
Imports GarroVik.Communication.CANDevice
Imports GarroVik.Communication.LINDevice

Namespace GarroVik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class MulticastCBContainer
        Inherits MulticastCBContainerBase

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="devices"></param>
        Public Sub New(devices As List(Of ControlBox))
            ' OfType silently drops boxes not implementing IMulticastCBDevice, and Nothing
            ' entries, so three boxes with one implementer yield a one-item list.
            MyBase.New(devices.OfType(Of IMulticastCBDevice)().ToList())
        End Sub

        Public Sub New(devices As List(Of IMulticastCBDevice))
            MyBase.New(devices)
        End Sub

    End Class

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Friend Class MulticastCBContainerInternal
        Inherits MulticastCBContainerBase

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="devices"></param>
        Public Sub New(devices As List(Of ControlBox))
            ' Filters the same way as the public constructor.
            MyBase.New(devices.OfType(Of IMulticastCBDevice)().ToList())
        End Sub

        Public Sub New(devices As List(Of IMulticastCBDevice))
            MyBase.New(devices)
        End Sub

    End Class

End Namespace
