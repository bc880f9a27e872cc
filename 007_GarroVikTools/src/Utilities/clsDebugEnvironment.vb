' Looks for a running COM automation object through Marshal.GetActiveObject, trying ProgIDs
' numbered from 20 down to 15. It returns the first object found, or Nothing when none answers;
' lookup failures are swallowed and the next number is tried.
Imports Microsoft.VisualBasic.Logging

Namespace Utilities
Public Class clsDebugEnvironment

    Private Shared Function GetVS_DTE() As Object
        Dim oVSStudioDTE As Object = Nothing

        Dim intVersionCounter As Integer = 20
        Do
            Try
                oVSStudioDTE = System.Runtime.InteropServices.Marshal.GetActiveObject("VisualStudio.DTE." & intVersionCounter.ToString & ".0")
                If Not oVSStudioDTE Is Nothing Then
                    Return oVSStudioDTE
                End If
            Catch ex As Exception
            End Try
            intVersionCounter -= 1
        Loop Until intVersionCounter < 15

        Return oVSStudioDTE
    End Function

    Public Shared Sub ClearOutputWindow()
    End Sub

End Class
End Namespace
