Imports GarroVik.Communication
Imports GarroVik.Communication.CBCommunicationDataElement

Namespace CBCommunicationDataElement

    ''' <summary>
    ''' The CSV columns of the base or the detail part of one fault entry. Its raw bytes are
    ''' decoded by the parser's CSV pattern: the pattern's decode function where it has one,
    ''' otherwise each column's format pattern applied to the bytes; header and unit rows follow
    ''' the parser's header list, joined by ";".
    ''' </summary>
    Public Class clsFaultEntryCSVExportElement
        Implements ICSVExportDataElement

        Private ReadOnly _oFWPlatform As enFirmwareFamily
        Private ReadOnly _iFaultEntryNum As Integer
        Private ReadOnly _iFaultNumber As Integer
        Private ReadOnly _oDiagVersion As Version
        Private ReadOnly _iLength As Integer
        Private ReadOnly _sFaultEntryDisplayed As String
        Private ReadOnly _iSnapshotNumber As Integer
        Private ReadOnly _oPattern As Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String)))
        Private ReadOnly _lstHeader As List(Of System.Enum)
        Private ReadOnly _dicUnit As Dictionary(Of System.Enum, String)
        Private _btar As Byte()
        Private _dicValues As New Dictionary(Of System.Enum, String)

        Public Sub New(oFWPlatform As enFirmwareFamily, iFaultEntryNum As Integer, iFaultNumber As Integer, oDiagVersion As Version, iLength As Integer,
                       sFaultEntryDisplayed As String, bIsReadOnly As Boolean, iSnapshotNumber As Integer,
                       oPattern As Tuple(Of Dictionary(Of System.Enum, String), Func(Of Byte(), Dictionary(Of System.Enum, String))),
                       lstHeader As List(Of System.Enum), dicUnit As Dictionary(Of System.Enum, String), bBaseData As Boolean)
            _oFWPlatform = oFWPlatform
            _iFaultEntryNum = iFaultEntryNum
            _iFaultNumber = iFaultNumber
            _oDiagVersion = oDiagVersion
            _iLength = iLength
            _sFaultEntryDisplayed = sFaultEntryDisplayed
            _iSnapshotNumber = iSnapshotNumber
            _oPattern = oPattern
            _lstHeader = If(lstHeader, New List(Of System.Enum))
            _dicUnit = If(dicUnit, New Dictionary(Of System.Enum, String))
        End Sub

        Public Property RawData As Byte() Implements ICSVExportDataElement.RawData
            Get
                Return _btar
            End Get
            Set(value As Byte())
                _btar = value
                _dicValues = New Dictionary(Of System.Enum, String)
                If _btar Is Nothing OrElse _oPattern Is Nothing Then Return
                If _oPattern.Item2 IsNot Nothing Then
                    _dicValues = If(_oPattern.Item2(_btar), New Dictionary(Of System.Enum, String))
                ElseIf _oPattern.Item1 IsNot Nothing Then
                    For Each kvp As KeyValuePair(Of System.Enum, String) In _oPattern.Item1
                        Dim oColumn As New clsFaultEntryDataElement(_oFWPlatform, _iFaultEntryNum, _iFaultNumber, _oDiagVersion, _iLength, _sFaultEntryDisplayed, True, Nothing, Nothing, kvp.Value)
                        oColumn.RawData = _btar
                        _dicValues(kvp.Key) = oColumn.FormattedValue
                    Next
                End If
            End Set
        End Property

        Public ReadOnly Property CSVDataElements As Dictionary(Of System.Enum, String) Implements ICSVExportDataElement.CSVDataElements
            Get
                Return _dicValues
            End Get
        End Property

        Public ReadOnly Property SnapshotNumber As Integer Implements ICSVExport.SnapshotNumber
            Get
                Return _iSnapshotNumber
            End Get
        End Property

        Public ReadOnly Property CSVDataHeader As String Implements ICSVExport.CSVDataHeader
            Get
                Return String.Join(";", _lstHeader.Select(Function(o) o.ToString()).ToArray())
            End Get
        End Property

        Public ReadOnly Property CSVDataUnit As String Implements ICSVExport.CSVDataUnit
            Get
                Return String.Join(";", _lstHeader.Select(Function(o) If(_dicUnit.ContainsKey(o), _dicUnit(o), "")).ToArray())
            End Get
        End Property

        Public ReadOnly Property CSVDataValues As String Implements ICSVExport.CSVDataValues
            Get
                Return String.Join(";", _lstHeader.Select(Function(o) If(_dicValues.ContainsKey(o), _dicValues(o), "")).ToArray())
            End Get
        End Property

    End Class

End Namespace
