' Reads the type name of a COM object from the type information it exposes through IDispatch. It
' returns an empty string when the object is Nothing, is not a COM object, does not implement
' IDispatch, or any lookup throws.
Namespace Utilities
Public Class clsCOMHelper
    Public Shared Function GetTypeName(ByVal comObj As Object) As String
        If comObj Is Nothing Then
            Return String.Empty
        End If

        If Not Runtime.InteropServices.Marshal.IsComObject(comObj) Then
            Return String.Empty
        End If

        Dim pDispatch As IDispatch = TryCast(comObj, IDispatch)
        If pDispatch Is Nothing Then
            Return String.Empty
        End If

        Dim iTypeInfo As Runtime.InteropServices.ComTypes.ITypeInfo = Nothing

        Try
            Try
                ' Asks for type info index 0 with locale 0. If this throws, the method returns
                ' early and iTypeInfo is still Nothing for the Finally block.
                pDispatch.GetTypeInfo(0, 0, iTypeInfo)
            Catch ex As Exception
                Return String.Empty
            End Try

            Dim typeName, DocString, HelpFile As String
            Dim HelpContext As Integer

            typeName = ""
            DocString = ""
            HelpFile = ""
            HelpContext = -1

            Try
                ' Member id -1 asks for the documentation of the type itself rather than of one of
                ' its members. Only the name is used.
                iTypeInfo.GetDocumentation(-1, typeName, DocString, HelpContext, HelpFile)
            Catch ex As Exception
                Return String.Empty
            End Try

            Return typeName

        Catch ex As Exception
            Return String.Empty
        Finally
            ' Releases the wrapper for the type info on every exit path, including the early
            ' returns above.
            If iTypeInfo IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(iTypeInfo)
        End Try
    End Function
End Class
End Namespace
