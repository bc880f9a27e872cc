Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsableAttribute>
    Public Interface IXCPDAQParameter

        ''' <summary>
        ''' Values are implicit 0 to 4 and not sorted by period. DRIVETESTTASK (3) sits between the
        ''' 10 ms MAINTASK (2) and the 1000 ms LONGTASK (4).
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute>
        Enum enDAQTimeInterval
            TINYTASK           '1 ms Condition
            SHORTTASK          '5 ms Condition
            MAINTASK           '10 ms Condition
            DRIVETESTTASK      'If this Condition was not defined in the upper condition, it will be placed in the 10ms Condition
            LONGTASK           '1000 ms Condition
        End Enum

        Property IsInternal As Boolean
        Property ParameterName As String
        Property ShortName As String
        Property AxisName As String
        ReadOnly Property UnitString As String
        Property DAQTimeInterval As enDAQTimeInterval

        ReadOnly Property BaseAddress As Integer
        ReadOnly Property AddressOffset As Integer
        ReadOnly Property Address As Integer

        ReadOnly Property Signed As Boolean
        Property BitCount As Integer
        ReadOnly Property UsedBytes As Integer

        Property BitMask As String
        ReadOnly Property BitOffset As Integer

        ''' <summary>
        ''' The two overloads keep the raw value's sign. A ULong above Long.MaxValue would not fit
        ''' the Long form.
        ''' </summary>
        Overloads Function Calculate(u64Value As ULong) As Decimal
        Overloads Function Calculate(lngValue As Long) As Decimal

        ReadOnly Property IsIDData As Boolean
        Property IDDataID As Integer
    End Interface

End Namespace
