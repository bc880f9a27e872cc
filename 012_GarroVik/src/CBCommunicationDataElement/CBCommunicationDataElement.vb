' Declares contracts for data elements decoded from raw device bytes. Each element carries its raw
' bytes next to formatted and unparsed text, a format pattern and replacement delegates, plus
' settings for how raw bytes are printed. IIDElement adds an ID payload and IFaultElement adds
' fault-entry details; the CSV interfaces let an entry be exported as header, unit and value text.
Imports GarroVik.Communication

Namespace CBCommunicationDataElement
    Public Interface IDataElement

        ReadOnly Property Name() As String
        ReadOnly Property FormattedValue() As String
        ReadOnly Property NonParsedValue() As String
        Property RawData() As Byte()
        ReadOnly Property FormatPattern() As String
        ReadOnly Property IsVisibleByCustomer() As Boolean
        ReadOnly Property IsReadOnly() As Boolean
        ''' <summary>
        ''' Both delegates map data to text, but they take different inputs: this one takes the
        ''' whole byte array, the next takes a single Long value.
        ''' </summary>
        ReadOnly Property FullReplaceDelegate() As Func(Of Byte(), String)
        ReadOnly Property ValueReplaceDelegate() As Func(Of Long, String)
        ReadOnly Property RawDataString() As String

        Property PrintRawData() As Boolean
        Property RawDataDelimiter() As String
        Property RawDataPrefix() As String
        Property HexOutput() As Boolean
        Property Length() As Integer
        Property Signed() As Boolean
        Property SortingField() As Object
        Property Tag() As Object

    End Interface


    Public Interface ICSVExport

        ReadOnly Property SnapshotNumber() As Integer
        ReadOnly Property CSVDataHeader() As String
        ReadOnly Property CSVDataUnit() As String
        ReadOnly Property CSVDataValues() As String
    End Interface

    ''' <summary>
    ''' A CSV export part of a fault entry: its values by field and the raw bytes they come from.
    ''' </summary>
    Public Interface ICSVExportDataElement
        Inherits ICSVExport

        ''' <summary>
        ''' Keys are typed as System.Enum, so members of different enum types can share one
        ''' dictionary.
        ''' </summary>
        ReadOnly Property CSVDataElements() As Dictionary(Of System.Enum, String)
        ''' <summary>
        ''' IDataElement has a RawData property with the same signature, so one class member can
        ''' implement both through its Implements clause.
        ''' </summary>
        Property RawData() As Byte()
    End Interface


    Public Interface IIDElement
        Inherits IDataElement

        ReadOnly Property CBID() As Global.GarroVik.Communication.Base.DataTypes.ECBIDData
    End Interface

    Public Interface IFaultElement
        Inherits IDataElement

        ReadOnly Property FaultEntryNum() As Integer
        ''' <summary>
        ''' The brackets escape the Enum keyword so it can be used as the property type.
        ''' </summary>
        ReadOnly Property FaultNumber() As [Enum]
        ReadOnly Property FaultNum() As Integer
        ReadOnly Property VisibleFault() As String
        ReadOnly Property FWPlatform() As enFirmwareFamily

        Property DiagVersion() As Version
        Property LoggedFaultsSinceClear() As Integer
        ''' <summary>
        ''' Typed as UInt32, so an operation time can never be negative.
        ''' </summary>
        Property OperationTime() As UInt32

    End Interface


End Namespace
