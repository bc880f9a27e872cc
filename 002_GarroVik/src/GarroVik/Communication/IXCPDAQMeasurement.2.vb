' Declares where one XCP DAQ measurement sits in the DAQ layout: its parameter, list, ODT, entry
' and byte indices, with an entry byte count that depends on a granularity argument.
Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsableAttribute>
    Public Interface IXCPDAQMeasurement
        ReadOnly Property IXCPDAQParameter As IXCPDAQParameter
        Property DAQListIndex As Integer
        Property ODTListNumber As Integer
        Property ODTEntryNumber As Integer
        Property ODTEntryByteIndex As Integer
        ReadOnly Property ODTEntryByteCount(iGranularityODTEntrySize_DAQ As Integer) As Integer

        Overloads Function ToString() As String 'Testing purposes


    End Interface

End Namespace
