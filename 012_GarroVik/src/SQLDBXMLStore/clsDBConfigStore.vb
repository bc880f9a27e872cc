' Configures a connector for the config store: each constructor gives the session data to the base
' class, sets the connection string, then calls init to register both tables.
Imports GarroVik.ObjectData

Namespace SQLDBXMLStore
    Public Class clsDBConfigStore
        Inherits clsDBConnector


        Public Sub New(ByVal oSessionData As ISessionData, ByVal sConnectionString As String)
            MyBase.New(oSessionData)
            ConnectionString = sConnectionString
            init()
        End Sub

        Public Sub New(ByVal oSessionData As ISessionData, ByVal sDBSource As String, ByVal sDBUser As String, ByVal sDBPWD As String)
            MyBase.New(oSessionData)
            ' The database name is fixed, so the caller supplies only source, user and password.
            Dim sDBName = "config_store"
            Try
                ConnectionString = $"Database={sDBName};Data Source={sDBSource};User Id={sDBUser};Password={sDBPWD}"
            Catch e As Exception
                ConnectionString = ""
            End Try

            init()
        End Sub

        ''' <summary>
        ''' Fresh collections on each call keep Dictionary.Add from meeting a duplicate key.
        ''' </summary>
        Private Sub init()
            TableNames = New Dictionary(Of enTableNames, String)
            Tables2Check = New List(Of enTableNames)

            TableNames.Add(enTableNames.Config, "config")
            Tables2Check.Add(enTableNames.Config)

            TableNames.Add(enTableNames.ConfigData, "configdata")
            Tables2Check.Add(enTableNames.ConfigData)
        End Sub
    End Class
End Namespace
