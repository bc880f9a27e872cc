' Builds and caches, per firmware version, a sorted list of the responsibility tags found in the
' parameter definitions, and checks whether a value fits a bit width. HasResponsibilityFilter
' parses a version on its first request and stores the result in the shared dictionary.
' getResponsibilityFilterList then returns that cached list, or a new empty list when no real
' filter exists. The dictionary must be assigned before these members are used.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports GarroVik.Communication.Utilities

Namespace GarroVik.Communication
Partial Public Class FactoryParameterLOGICdrive2_0
    Implements IFactoryParameter

#Region "Fields"
    Private _ResponsibiltyFilter As Dictionary(Of Version, List(Of String))
#End Region

    ''' <summary>
    ''' Writes the allowed range to the ByRef outputs even when it returns False. For example, 8
    ''' bits signed gives -128..127 and 8 bits unsigned gives 0..255.
    ''' </summary>
    Public Shared Function IsValueFittingBitcount(intFirmwareValue As Long, iBitcount As Integer, signed As EnumSigned, ByRef iPosMaxValue As Long, ByRef iNegMaxValue As Long) As Boolean
        Dim bFits As Boolean = False
        If iBitcount < 1 Then
            Throw New Exception("Bitcount of firmware parameter is smaller then 1!")
        End If
        Select Case signed
            Case EnumSigned.SIGNED
                iNegMaxValue = 0L - (1L << (iBitcount - 1))
                iPosMaxValue = (1L << (iBitcount - 1)) - 1L
            Case EnumSigned.UNSIGNED
                If intFirmwareValue < 0L Then
                    Throw New Exception("Firmware value is negative, although parameter is defined as unsigned for value: " & intFirmwareValue.ToString())
                End If
                iNegMaxValue = 0L
                iPosMaxValue = (1L << iBitcount) - 1L
            Case EnumSigned.NOT_SPECIFIED
                Throw New Exception("FW value not fitting " & intFirmwareValue.ToString())
        End Select
        ' Both bounds are inclusive.
        If intFirmwareValue <= iPosMaxValue AndAlso intFirmwareValue >= iNegMaxValue Then
            bFits = True
        End If
        Return bFits
    End Function

#Region "Properties"
    Private Property ResponsibiltyFilter As Dictionary(Of Version, List(Of String))
        Get
            Return _ResponsibiltyFilter
        End Get
        Set(value As Dictionary(Of Version, List(Of String)))
            _ResponsibiltyFilter = value
        End Set
    End Property
#End Region
    Public ReadOnly Property HasResponsibilityFilter(oVersion As Version) As Boolean Implements IFactoryParameter.HasResponsibilityFilter
        Get
            ' If the version is unknown or parsing fails, no key is added, so the result is False
            ' and parsing is tried again on the next call.
            If Not ResponsibiltyFilter.ContainsKey(oVersion) Then parseResponsibilityFilter(oVersion)
            ' A list holding only "N/A" or "" counts as no filter.
            Return ResponsibiltyFilter.ContainsKey(oVersion) AndAlso ResponsibiltyFilter(oVersion) IsNot Nothing AndAlso (ResponsibiltyFilter(oVersion).Count > 1 OrElse
                                                  (ResponsibiltyFilter(oVersion).Count = 1 AndAlso Not ResponsibiltyFilter(oVersion).Contains("N/A") AndAlso Not ResponsibiltyFilter(oVersion).Contains("")))
        End Get
    End Property
    Public Function getResponsibilityFilterList(oVersion As Version) As List(Of String) Implements IFactoryParameter.getResponsibilityFilterList
        If HasResponsibilityFilter(oVersion) Then
            Return ResponsibiltyFilter(oVersion)
        End If
        Return New List(Of String)
    End Function
    Protected Function parseResponsibilityFilter(oVersion As Version) As Boolean
        Try
            If Not ParameterSetDefinitions.ContainsKey(oVersion) Then Return False
            ' Removes any old entry first, because Dictionary.Add throws on an existing key.
            If ResponsibiltyFilter.ContainsKey(oVersion) Then ResponsibiltyFilter.Remove(oVersion)
            Dim lstResponsibilities As New List(Of String)
            For Each paramDefintion As SParameterDefinition In ParameterSetDefinitions(oVersion).Values
                ' The text "a; b;;" becomes "A", "B" and "". Except drops tags already collected
                ' and also repeats within this split.
                lstResponsibilities.AddRange(paramDefintion.Responsibility.ToUpper.Replace(" ", "").Split(";"c).ToList.Except(lstResponsibilities)) 'avoid duplicates
            Next
            ' Deduplication leaves at most one empty entry, so one Remove clears it.
            If lstResponsibilities.Contains("") Then lstResponsibilities.Remove("")
            lstResponsibilities.Sort()
            ResponsibiltyFilter.Add(oVersion, lstResponsibilities)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
