Namespace DriveTest

    ''' <summary>
    ''' The ranges of one drive-test measurement (optimal ranges over time, average and standard
    ''' deviation ranges per direction) and the check of a measured point against them.
    ''' </summary>
    <Serializable()>
    Public Class clsDriveTestRangeCollection
        Inherits List(Of clsDriveTestRange)

        Public Enum enOutOfToleranceDir
            NONE
            BELOW
            ABOVE
        End Enum

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal lstRanges As List(Of clsDriveTestRange))
            MyBase.New()
            If lstRanges IsNot Nothing Then Me.AddRange(lstRanges)
        End Sub

        Public ReadOnly Property hasAnyRangeDefined() As Boolean
            Get
                Return Me.Count > 0
            End Get
        End Property

        Public Function isOptRangeLimitExceeded(ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, ByVal dblTime As Double, ByVal dblValue As Double, ByRef oOutOfToleranceDir As enOutOfToleranceDir) As Boolean
            Dim oInterpolatedRange As clsDriveTestRange = Nothing
            Return isOptRangeLimitExceeded(oDir, dblTime, dblValue, oInterpolatedRange, oOutOfToleranceDir)
        End Function

        ''' <summary>
        ''' Interpolates the optimal range of the direction linearly at dblTime (before the first or
        ''' after the last point the outer point holds) and tells whether dblValue lies outside it.
        ''' Without an optimal range for the direction nothing is exceeded.
        ''' </summary>
        Public Function isOptRangeLimitExceeded(ByVal oDir As clsDriveTestMeasurement.enAutoMoveCurrentDirection, ByVal dblTime As Double, ByVal dblValue As Double, ByRef oInterpolatedRange As clsDriveTestRange, ByRef oOutOfToleranceDir As enOutOfToleranceDir) As Boolean
            oOutOfToleranceDir = enOutOfToleranceDir.NONE
            oInterpolatedRange = Nothing
            Dim lstOpt As List(Of clsDriveTestRange) = Me.FindAll(Function(r) r.RangeTypeEn = clsDriveTestRange.enRangeType.OPTIMALRANGE AndAlso r.DirectionEn = oDir)
            If lstOpt.Count = 0 Then Return False
            lstOpt.Sort(Function(a, b) a.Time.CompareTo(b.Time))

            Dim dblMin As Double
            Dim dblMax As Double
            If dblTime <= lstOpt(0).Time Then
                dblMin = lstOpt(0).MinRange : dblMax = lstOpt(0).MaxRange
            ElseIf dblTime >= lstOpt(lstOpt.Count - 1).Time Then
                dblMin = lstOpt(lstOpt.Count - 1).MinRange : dblMax = lstOpt(lstOpt.Count - 1).MaxRange
            Else
                For i As Integer = 1 To lstOpt.Count - 1
                    If dblTime <= lstOpt(i).Time Then
                        Dim oLow As clsDriveTestRange = lstOpt(i - 1)
                        Dim oHigh As clsDriveTestRange = lstOpt(i)
                        Dim dblFactor As Double = (dblTime - oLow.Time) / (oHigh.Time - oLow.Time)
                        dblMin = oLow.MinRange + (oHigh.MinRange - oLow.MinRange) * dblFactor
                        dblMax = oLow.MaxRange + (oHigh.MaxRange - oLow.MaxRange) * dblFactor
                        Exit For
                    End If
                Next
            End If

            oInterpolatedRange = New clsDriveTestRange(lstOpt(0).FK_DriveTestMeasurementID, lstOpt(0).FK_DriveTestParameterID, clsDriveTestRange.enRangeType.OPTIMALRANGE, oDir, dblTime, dblMin, dblMax)
            If dblValue < dblMin Then
                oOutOfToleranceDir = enOutOfToleranceDir.BELOW
            ElseIf dblValue > dblMax Then
                oOutOfToleranceDir = enOutOfToleranceDir.ABOVE
            End If
            Return oOutOfToleranceDir <> enOutOfToleranceDir.NONE
        End Function

    End Class

End Namespace
