' Reads the type name of a COM object from its IDispatch type information. It returns an empty
' string when the object is Nothing, is not a COM object or lacks IDispatch, or when any lookup
' throws.
Imports System.Runtime.InteropServices.ComTypes
Imports System.Runtime.InteropServices

Namespace Utilities
    Public Class clsCOMHelper

        ''' <summary>
        ''' 從 COM 物件取得 TypeInfo 並讀取顯示名稱。
        ''' </summary>
        ''' <param name="comObj">建立後的 COM 物件</param>
        ''' <returns>類型的顯示名稱 (例如 "Word.Application")，失敗時回傳空字串</returns>
        Public Shared Function GetTypeName(comObj As Object) As String
            If comObj Is Nothing Then Return String.Empty
            If Not Runtime.InteropServices.Marshal.IsComObject(comObj) Then Return String.Empty
            Dim dispatch As IDispatch = TryCast(comObj, IDispatch)
            If dispatch Is Nothing Then Return String.Empty
            Dim typeInfo As ITypeInfo = Nothing
            Try
                Try
                    ' Index 0 with locale 0 asks for the object's dispatch type info; if this call
                    ' throws, the lookup ends with an empty string.
                    dispatch.GetTypeInfo(0, 0, typeInfo)
                Catch ex As Exception
                    Return String.Empty
                End Try
                Dim bstrName As String = ""
                Dim bstrDoc As String = ""
                Dim bstrHelp As String = ""
                Dim dwHelpContext As Integer = -1
                Try
                    ' Member id -1 selects documentation for the type itself rather than for one
                    ' of its members, so bstrName receives the type's name.
                    typeInfo.GetDocumentation(-1, bstrName, bstrDoc, dwHelpContext, bstrHelp)
                Catch ex As Exception
                    Return String.Empty
                End Try
                Return bstrName
            Catch ex As Exception
                Return String.Empty
            Finally
                ' Releases the wrapper around the type info on every exit path, including the
                ' early returns above.
                If typeInfo IsNot Nothing Then
                    Marshal.ReleaseComObject(typeInfo)
                End If
            End Try
        End Function

    End Class
End Namespace
