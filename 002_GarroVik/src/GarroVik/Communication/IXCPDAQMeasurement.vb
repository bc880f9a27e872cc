Imports System.ComponentModel
Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface IXCPDAQMeasurement

    ReadOnly Property IXCPDAQParameter As IXCPDAQParameter

    ''' <summary>Gets or sets the index of the DAQ list to which this parameter belongs.</summary>
    Property DAQListIndex As Integer

    ''' <summary>Gets or sets the list number of the ODT that contains this parameter's data.</summary>
    Property ODTListNumber As Integer

    ''' <summary>Gets or sets the entry number of this parameter within its ODT.</summary>
    Property ODTEntryNumber As Integer

    ''' <summary>Gets or sets the byte index in which to store the data of this parameter within the ODT.</summary>
    Property ODTEntryByteIndex As Integer

    ''' <summary>Returns the number of bytes that this parameter requires within (or across) its ODT entry
    ''' with a given ODT entry size.</summary>
    ReadOnly Property ODTEntryByteCount(ByVal iGranularityODTEntrySize_DAQ As Integer) As Integer

    ''' <summary>
    ''' In VB an implementing class has to map a method to this member with an Implements clause.
    ''' The ToString inherited from Object does not satisfy it on its own.
    ''' </summary>
    Function ToString() As String

End Interface
End Namespace
