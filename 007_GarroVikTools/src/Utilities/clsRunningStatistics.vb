' Accumulates the count, sum and sum of squares one value at a time, and after each value
' recomputes the mean, sample standard deviation and variance. All results stay current without
' storing the values themselves. Callers can only read the properties; update is the only code
' here that changes the totals.
Namespace Utilities
''' <summary>
''' Statistics calculations
''' </summary>
''' <remarks>
''' See Wikipedia article 'Algorithms for calculating variance' at https://en.wikipedia.org/wiki/Algorithms_for_calculating_variance#Two-pass_algorithm for explanation
''' </remarks>
Public Class clsRunningStatistics
    ''' <summary>
    ''' Kept by an incremental formula rather than recomputed as dSum / iCount.
    ''' </summary>
    Dim dMean As Double
    Dim dStandardDeviation As Double
    Dim dVariance As Double
    Dim dSumOfSquares As Double
    Dim dSum As Double
    Dim iCount As Integer

    Public Sub update(ByVal dValue As Double)
        iCount += 1
        dSum += dValue
        dSumOfSquares += dValue * dValue
        ' Each value moves the mean by its distance from the mean divided by the new count. For
        ' example, with mean 2, adding 4 at count 2 gives 2 + (4 - 2) / 2 = 3.
        dMean += (dValue - dMean) / iCount
        ' Sample standard deviation from the running totals: sqrt((n·Σx² − (Σx)²) / (n(n − 1))).
        ' For 2 and 4 this is (2·20 − 36) / 2 = 2, so StdDev ≈ 1.414 and Variance is 2. With a
        ' single value both parts are zero, so StdDev and Variance are NaN until a second value
        ' arrives.
        dStandardDeviation = Math.Sqrt((iCount * dSumOfSquares - dSum * dSum) / (iCount * (iCount - 1)))

        ' recalculate variance
        dVariance = dStandardDeviation * dStandardDeviation
    End Sub

    Public Property Mean() As Double
        Get
            Return dMean
        End Get
        Private Set(ByVal value As Double)
            dMean = value
        End Set
    End Property

    Public Property StdDev() As Double
        Get
            Return dStandardDeviation
        End Get
        Private Set(ByVal value As Double)
            dStandardDeviation = value
        End Set
    End Property

    Public Property SumOfSquares() As Double
        Get
            Return dSumOfSquares
        End Get
        Private Set(ByVal value As Double)
            dSumOfSquares = value
        End Set
    End Property

    Public Property Variance() As Double
        Get
            Return dVariance
        End Get
        Private Set(ByVal value As Double)
            dVariance = value
        End Set
    End Property

    Public Property Sum() As Double
        Get
            Return dSum
        End Get
        Private Set(ByVal value As Double)
            dSum = value
        End Set
    End Property

    Public Property Count() As Integer
        Get
            Return iCount
        End Get
        Private Set(ByVal value As Integer)
            iCount = value
        End Set
    End Property

    ''' <summary>
    ''' Writes one "label: value" line per statistic, each ending in a line feed.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim sbOutput As New System.Text.StringBuilder()
        sbOutput.Append("sum: ")
        sbOutput.Append(dSum)
        sbOutput.Append(Constants.vbLf)

        sbOutput.Append("sum of x²: ")
        sbOutput.Append(dSumOfSquares)
        sbOutput.Append(Constants.vbLf)

        sbOutput.Append("mean: ")
        sbOutput.Append(dMean)
        sbOutput.Append(Constants.vbLf)

        sbOutput.Append("stddev: ")
        sbOutput.Append(dStandardDeviation)
        sbOutput.Append(Constants.vbLf)

        sbOutput.Append("variance: ")
        sbOutput.Append(dVariance)
        sbOutput.Append(Constants.vbLf)

        Return sbOutput.ToString()
    End Function

    ''' <summary>
    ''' Feeds eight sample values through update. They give sum 50, sum of squares 644, mean 6.25,
    ''' and variance 2652 / 56 ≈ 47.36, so stddev ≈ 6.88.
    ''' </summary>
    Public Shared Sub doTests(ByVal args As String())
        Dim values As Double() = {5, 4, 23, 2, 3, 6, 4, 3}

        Dim stats As New clsRunningStatistics()

        For i As Integer = 0 To values.Length - 1
            stats.update(values(i))
        Next
    End Sub
End Class
End Namespace
