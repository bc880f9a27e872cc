Imports System.Xml
Imports GarroVik
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore

''' <summary>The object store over MariaDB (schema from SQLDBXMLStore/schema.sql) and over XML.</summary>
Public Class StoreTests

    ''' <summary>
    ''' An unset or empty environment variable falls back to the default, so the tests run without
    ''' any configuration when the server matches the defaults.
    ''' </summary>
    Private Shared Function Env(strName As String, strDefault As String) As String
        Dim strValue = Environment.GetEnvironmentVariable(strName)
        Return If(String.IsNullOrEmpty(strValue), strDefault, strValue)
    End Function

    Private Shared Function NewDBStore() As clsDBStore
        ' Database name, host and credentials come from the GARROVIK_DB_* variables through Env.
        Return New clsDBStore(New clsSessionData(), "param_intern", Env("GARROVIK_DB_HOST", "localhost"), Env("GARROVIK_DB_USER", "garrovik"), Env("GARROVIK_DB_PASSWORD", "garrovik"))
    End Function

    <Fact>
    Public Sub DBStoreInsertsReadsUpdatesAndDeletesAControlbox()
        Dim oStore = NewDBStore()
        ' A reachable database is required; connect must succeed before any statement is sent.
        Assert.True(oStore.connect())
        Dim oCB As New clsControlbox With {.Name = "Desk 4"}
        Dim intNewID As Integer
        ' insert returns the new row's ID through the ByRef argument, and that ID then keys each
        ' WHERE clause.
        Assert.True(oStore.insert(Of clsControlbox)(oCB, intNewID))
        ' select takes a raw WHERE fragment, written with a leading space.
        Dim oBack = oStore.select(Of clsControlbox)(" WHERE ID = " & intNewID).Single()
        Assert.Equal("Desk 4", oBack.Name)
        oBack.Name = "Desk 5"
        Assert.True(oStore.update(Of clsControlbox)(oBack))
        Assert.Equal("Desk 5", oStore.select(Of clsControlbox)(" WHERE ID = " & intNewID).Single().Name)
        Assert.True(oStore.delete(Of clsControlbox)(oBack))
        Assert.Empty(oStore.select(Of clsControlbox)(" WHERE ID = " & intNewID))
    End Sub

    <Fact>
    Public Sub DBStoreKeepsFirmwareParameterSetAndDetails()
        Dim oStore = NewDBStore()
        Assert.True(oStore.connect())
        Dim oFW As New clsFirmware With {.ShortFWRevision = "3.1.0"}
        Dim intFWID As Integer
        ' Rows are inserted parent first, and each child carries the ID returned for its parent.
        Assert.True(oStore.insert(Of clsFirmware)(oFW, intFWID))
        Dim oPS As New clsParameterSet With {.FK_FirmwareID = intFWID, .Name = "Default"}
        Dim intPSID As Integer
        Assert.True(oStore.insert(Of clsParameterSet)(oPS, intPSID))
        Dim oDetail As New clsParameterSetDetail With {.FK_F_ParameterSetID = intPSID, .FK_F_ParameterID = 12, .FirmwareValue = 300}
        Dim intDetailID As Integer
        Assert.True(oStore.insert(Of clsParameterSetDetail)(oDetail, intDetailID))

        Assert.Equal("3.1.0", oStore.select(Of clsFirmware)(" WHERE ID = " & intFWID).Single().ShortFWRevision)
        Assert.Equal("Default", oStore.select(Of clsParameterSet)(" WHERE FK_FirmwareID = " & intFWID).Single().Name)
        Dim oDetailBack = oStore.select(Of clsParameterSetDetail)(" WHERE FK_F_ParametersetID = " & intPSID).Single()
        ' FirmwareValue reads back as a Long, so the expected value is written 300L.
        Assert.Equal(300L, oDetailBack.FirmwareValue)
        Assert.Equal(12, oDetailBack.FK_F_ParameterID)
        ' Deletes run in reverse order of insertion, so each row goes before the row it refers to.
        Assert.True(oStore.delete(Of clsParameterSetDetail)(oDetailBack))
        Assert.True(oStore.delete(Of clsParameterSet)(oStore.select(Of clsParameterSet)(" WHERE ID = " & intPSID).Single()))
        Assert.True(oStore.delete(Of clsFirmware)(oStore.select(Of clsFirmware)(" WHERE ID = " & intFWID).Single()))
    End Sub

    <Fact>
    Public Sub XMLStoreReadsTheObjectsOfADocumentAndTheirChildren()
        Dim oCB As New clsControlbox With {.ID = 4, .Name = "Desk 4"}
        Dim oFW As New clsFirmware With {.ID = 7, .FK_ControlboxID = 4, .ShortFWRevision = "3.1.0"}
        Dim oOtherCB As New clsControlbox With {.ID = 5, .Name = "Desk 5"}
        Dim oOtherFW As New clsFirmware With {.ID = 8, .FK_ControlboxID = 5, .ShortFWRevision = "9.9.9"}
        ' The configuration nests each control box's firmware in its element.
        Dim oXml As New XmlDocument
        ' getXmlStringFromObject writes each control box with the given firmware nested inside its
        ' element, and both are wrapped in one root.
        oXml.LoadXml("<config>" & clsXmlHelper.getXmlStringFromObject(oCB, New ArrayList From {oFW}) & clsXmlHelper.getXmlStringFromObject(oOtherCB, New ArrayList From {oOtherFW}) & "</config>")
        Dim oStore As New clsXMLStore(New clsSessionData(), oXml)

        ' Both control boxes come back, in document order.
        Assert.Equal({"Desk 4", "Desk 5"}, oStore.select(Of clsControlbox)(oXml).Select(Function(o) o.Name).ToArray())
        ' With oCB as the parent, only firmware nested under control box 4 is returned, not the
        ' 9.9.9 entry under box 5.
        Dim lstFW = oStore.select(Of clsFirmware, clsControlbox)(False, oXml, oCB)
        Assert.Equal("3.1.0", lstFW.Single().ShortFWRevision)
    End Sub

    <Fact>
    Public Sub XMLStoreReadsItsOwnDocumentWhenNoneIsGiven()
        Dim oXml As New XmlDocument
        oXml.LoadXml("<config>" & clsXmlHelper.getXmlStringFromObject(New clsControlbox With {.ID = 4, .Name = "Desk 4"}) & "</config>")
        Dim oStore As New clsXMLStore(New clsSessionData(), oXml)
        ' The CType makes Nothing resolve to the XmlDocument overload; the store then reads the
        ' document it was constructed with.
        Assert.Equal("Desk 4", oStore.select(Of clsControlbox)(CType(Nothing, XmlDocument)).Single().Name)
    End Sub

    <Fact>
    Public Sub XMLStoreReadsBinaryDataOfAComplexObjectBack()
        Dim oBlock As New clsExtendedParameterBlock With {.ID = 3, .ConfigRevision = "1.0.0", .RawData = New Byte() {1, 2, 3}}
        Dim oXml As New XmlDocument
        ' The final True here and the True passed to select are paired in this test so that
        ' RawData makes the round trip byte for byte.
        oXml.LoadXml("<config>" & clsXmlHelper.getXmlStringFromObject(oBlock, Nothing, Nothing, Nothing, True) & "</config>")
        Dim oStore As New clsXMLStore(New clsSessionData(), oXml)
        Assert.Equal(New Byte() {1, 2, 3}, oStore.select(Of clsExtendedParameterBlock)(True).Single().RawData)
    End Sub

End Class
