Namespace Utilities

''' <summary>
''' Math functions for comparing machine precision doubles
''' -- Epsilon is the smallest value in double upon which computer can make a distinction.
''' </summary>
Public Class clsMath
    ''' <summary>
    ''' 0 means not yet computed.
    ''' </summary>
    Private Shared dEpsilon As Double = 0


    Public Shared ReadOnly Property Epsilon() As Double
        Get
            'Check if calculated before
            If dEpsilon = 0 Then dEpsilon = calcEpsilon()
            Return dEpsilon
        End Get
    End Property

    ''' <summary>
    ''' Halves until 1 + dHalf rounds back to 1. Doubling the last half gives the smallest power of
    ''' two that still changes 1, which is 2^-52 for IEEE doubles.
    ''' </summary>
    Private Shared Function calcEpsilon() As Double
        Dim dHalf As Double = 1
        Dim dNext As Double = 1
        Dim dSum As Double = 0

        While dSum <> dNext
            dHalf *= 0.5
            dSum = dNext + dHalf
        End While
        Return 2 * dHalf
    End Function

    ''' <summary>
    ''' Returns -1 when the values differ by less than Epsilon, 1 when by more, and 0 only at
    ''' exactly Epsilon. Epsilon is absolute, not scaled to the values.
    ''' </summary>
    Public Shared Function compareDoubleMachinePrecision(ByVal dValue1 As Double, ByVal dValue2 As Double) As Integer
        If Math.Abs(dValue1 - dValue2) < Epsilon Then Return -1
        If Math.Abs(dValue1 - dValue2) > Epsilon Then Return 1

        Return 0
    End Function

End Class

End Namespace
