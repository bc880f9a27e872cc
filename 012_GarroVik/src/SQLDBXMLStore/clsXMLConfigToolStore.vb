' Config-tool variant of the XML store that answers every select from one of the documents held by
' the session's zip file handler, picking the document by the requested type.
Option Explicit On

Imports GarroVik.ObjectData
Namespace SQLDBXMLStore
    Public Class clsXMLConfigToolStore
        Inherits clsXMLStore

        Public Sub New(ByVal oSessionData As ISessionData)
            MyBase.New(oSessionData)
        End Sub

        Protected Overrides Function getXMLDocument(Of T)() As Xml.XmlDocument

            Dim oDoc As Xml.XmlDocument
            Dim oTypeOfT As Type = GetType(T)

            ' clsHelper reads the help document, the three parameter-set types read the data
            ' document, and every other type falls back to the config document.
            If oTypeOfT Is GetType(clsHelper) Then
                oDoc = SessionData.XMLZipFileHandler.HelpXmlDocument
            ElseIf (oTypeOfT Is GetType(clsParameterSetCollection)) Or (oTypeOfT Is GetType(clsParameterSet)) Or (oTypeOfT Is GetType(clsParameterSetDetail)) Then
                oDoc = SessionData.XMLZipFileHandler.DataXmlDocument
            Else
                oDoc = SessionData.XMLZipFileHandler.ConfigXmlDocument
            End If

            Return oDoc

        End Function
    End Class
End Namespace
