' Sorts IDataElement items by casting each to clsControlboxDataElement and comparing their
' SortingField values with the IComparer passed in, then flipping the sign for descending order. A
' Nothing item always sorts before a non-null one, whatever the direction.
Imports System.ComponentModel
Imports GarroVik.CBCommunicationDataElement
Imports Tools
Imports UserControls

Namespace CBCommunicationDataElement
    Public Class clsFaultEntryComparer
        Implements IComparer(Of IDataElement)

        Private oComparer As IComparer
        Private oDirection As ListSortDirection

        Public Sub New(ByVal oComparer As IComparer, ByVal oSortOrder As ListSortDirection)
            Me.oComparer = oComparer
            Me.oDirection = oSortOrder
        End Sub

        Public Function Compare(x As IDataElement, y As IDataElement) As Integer Implements IComparer(Of IDataElement).Compare
            Dim iCompared As Integer = 0
            Try
                If x Is Nothing AndAlso y Is Nothing Then Return 0
                If x Is Nothing Then Return -1
                If y Is Nothing Then Return 1
                If x Is y Then Return 0

                Dim oOne As clsControlboxDataElement = CType(x, clsControlboxDataElement)
                Dim oTwo As clsControlboxDataElement = CType(y, clsControlboxDataElement)

                ' For descending order the result is multiplied by -1, so an inner result of 1
                ' becomes -1.
                iCompared = oComparer.Compare(oOne.SortingField, oTwo.SortingField) * CInt(IIf(oDirection = ComponentModel.ListSortDirection.Ascending, 1, -1))
                Return iCompared
            Catch ex As Exception
                ' If the cast or the inner comparison throws, iCompared is still 0, so the two
                ' items count as equal.
                Return iCompared
            End Try
        End Function

    End Class
End Namespace
