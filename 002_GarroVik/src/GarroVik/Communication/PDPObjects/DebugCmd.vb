' Carries a debug command as an opaque five-byte payload. The byte-array constructor copies
' indexes 1 to 5 of a received package, and RawPackage puts the command code back in front of
' those same bytes, so a rebuilt package repeats the received payload unchanged.
Option Strict On

Namespace GarroVik.Communication.PDPObjects
    Public Class DebugCmd
        Implements PDPCommand

        ''' <summary>
        ''' Only the byte-array constructor fills aRawInput.
        ''' </summary>
        Public Sub New()
            _Command = IPDPVirtualHandset.enumPDPCommands.DebugCMD
        End Sub
        Public Sub New(ByVal aData() As Byte)
            _Command = IPDPVirtualHandset.enumPDPCommands.DebugCMD
            ReDim aRawInput(4)
            ' Needs at least six input bytes; a shorter array makes Array.Copy throw.
            Array.Copy(aData, 1, aRawInput, 0, 5)
        End Sub
#Region "Properties from IPDPPCommands"
        Public Overridable ReadOnly Property Command() As IPDPVirtualHandset.enumPDPCommands Implements PDPCommand.Command
            Get
                Return _Command
            End Get
        End Property


        Public Overridable ReadOnly Property RawPackage() As Byte() Implements PDPCommand.RawPackage
            Get
                Dim aData(5) As Byte
                aData(0) = CByte(Me.Command)
                Array.Copy(aRawInput, 0, aData, 1, 5)
                Return aData
            End Get
        End Property
#End Region
#Region "Properties from IPDPVirtualHandset"
        Private aRawInput() As Byte
        Private _Command As IPDPVirtualHandset.enumPDPCommands
#End Region


    End Class
End Namespace
