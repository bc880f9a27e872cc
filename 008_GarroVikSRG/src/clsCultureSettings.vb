Imports System.Globalization
Imports System.Resources

''' <summary>
''' Display language of the activation dialogs (one instance for the application). getRMAStringSafe
''' looks a text up in the string table "GarroVik.SRG.CultureStrings" for the chosen language and
''' falls back to the text the caller passes, so a missing table or key never stops a dialog.
''' </summary>
Public Class clsCultureSettings

    ''' <summary>
    ''' de_DE is another name for German.
    ''' </summary>
    Public Enum enLanguage As Integer
        English = 0
        German = 1
        de_DE = German
    End Enum

    Private Shared _oInstance As clsCultureSettings
    Private Shared ReadOnly _oLock As New Object

    Private _eLanguage As enLanguage = enLanguage.English
    Private ReadOnly _oResourceManager As New ResourceManager("GarroVik.SRG.CultureStrings", GetType(clsCultureSettings).Assembly)

    Private Sub New()
    End Sub

    Public Shared Function GetInstance() As clsCultureSettings
        SyncLock _oLock
            If _oInstance Is Nothing Then _oInstance = New clsCultureSettings
            Return _oInstance
        End SyncLock
    End Function

    Public Sub setLanguage(ByVal eLanguage As enLanguage)
        _eLanguage = eLanguage
    End Sub

    Public ReadOnly Property Language As enLanguage
        Get
            Return _eLanguage
        End Get
    End Property

    Public Function getRMAStringSafe(ByVal strKey As String, ByVal strDefault As String) As String
        Try
            Dim oCulture As CultureInfo = If(_eLanguage = enLanguage.German, New CultureInfo("de-DE"), New CultureInfo("en-US"))
            Dim strText As String = _oResourceManager.GetString(strKey, oCulture)
            If Not String.IsNullOrEmpty(strText) Then Return strText
        Catch ex As Exception
        End Try
        Return strDefault
    End Function
End Class
