Namespace Utilities

    ''' <summary>
    ''' Measured values sorted by their time stamp, for the statistics of a drive-test measurement.
    ''' </summary>
    <Serializable()>
    Public Class clsStatisticalSortedDictionary
        Inherits SortedDictionary(Of Double, Double)

    End Class

End Namespace
