' Builds the filter string for Windows Forms file dialogs from a list of FilterInfo entries.
' Callers fill Infos through the constructors, addAllFileTypes or the list itself, then call
' toFilterString. That method writes each entry as a display part and a pattern part, cleaning
' every extension through normalizeExtension.
Imports System.Text

Public Class FileDialogFilterBuilder

    Private lstInfos As New List(Of FilterInfo)

    Public Sub New()

    End Sub

    Public Sub New(filter As FilterInfo)
        Infos.Add(filter)
    End Sub

    Public Sub New(filters As FilterInfo())
        Infos.AddRange(filters)
    End Sub

    ''' <summary>
    ''' Returns the live list, so whatever callers add or remove changes the output directly.
    ''' </summary>
    Public ReadOnly Property Infos As List(Of FilterInfo)
        Get
            Return lstInfos
        End Get
    End Property

    ''' <summary>
    ''' Examples: " *.txt " becomes "txt", "*." becomes empty, and "*.(a|b)" becomes "ab". Only a
    ''' leading "*." is stripped, and null or empty input comes back unchanged. Removing the
    ''' characters keeps an extension from breaking the pipe-separated format.
    ''' </summary>
    Private Function normalizeExtension(ByVal sExtension As String) As String
        Dim sNormalized = sExtension

        ' Null/empty guard 
        If Not String.IsNullOrEmpty(sNormalized) Then
            ' Trim to remove spaces 
            sNormalized = sNormalized.Trim()

            ' Remove leading pattern "*." if present 
            If sNormalized.StartsWith("*.") Then
                If sNormalized.Length > 2 Then
                    sNormalized = sNormalized.Substring(2)
                Else
                    sNormalized = String.Empty
                End If
            End If

            ' Remove illegal characters for filter strings 
            sNormalized = sNormalized.Replace("|", "").Replace("(", "") _
                           .Replace(")", "").Replace(";", "")
        End If

        Return sNormalized
    End Function

    Public Function toFilterString() As String
        Dim builder As New StringBuilder()

        ' Example: Title "Text", VisibleExtensions {"txt"} and Extensions {"*.txt", "log"} give
        ' "Text (*.txt)|*.txt;*.log"; each later entry is joined after another "|".
        For i = 0 To Infos.Count - 1
            Dim filter As FilterInfo = Infos(i)

            ' All segments are separated by the pipe character "|" 
            If i > 0 Then
                builder.Append("|"c)
            End If

            ' [title <space>] 
            builder.Append(filter.Title).Append(" "c)

            ' [visible-extensions]<pipe> 
            Dim visibleExtensionsArray As String() = filter.VisibleExtensions
            ' The -1 for Nothing only makes the count test fail, so a missing or empty array
            ' writes just "Title |" with no list in parentheses.
            Dim arrayCount = If(visibleExtensionsArray IsNot Nothing,
                            visibleExtensionsArray.Length, -1)
            If arrayCount > 0 Then
                builder.Append("("c)

                For j = 0 To arrayCount - 1
                    If j > 0 Then
                        builder.Append(", ")
                    End If

                    Dim sNormalizedExtension = normalizeExtension(visibleExtensionsArray(j))
                    builder.Append("*.").Append(sNormalizedExtension)
                Next
                builder.Append(")"c).Append("|"c)
            Else
                builder.Append("|"c)
            End If

            ' [extensions] 
            Dim extensionArray As String() = filter.Extensions
            arrayCount = If(extensionArray IsNot Nothing,
                            extensionArray.Length, -1)
            ' With no extensions the entry ends right after its pipe, leaving an empty pattern.
            If arrayCount > 0 Then
                For j = 0 To arrayCount - 1
                    If j > 0 Then
                        builder.Append(";"c)
                    End If

                    Dim sNormalizedExtension = normalizeExtension(extensionArray(j))
                    builder.Append("*.").Append(sNormalizedExtension)
                Next
            End If
        Next

        Return builder.ToString()
    End Function

    Public Sub addAllFileTypes(sTitle As String)
        Dim fi As New FilterInfo(sTitle)
        ' "*" does not start with "*.", so normalizeExtension keeps it and toFilterString writes
        ' "*.*".
        fi.Extensions = {"*"}
        lstInfos.Add(fi)
    End Sub
End Class
