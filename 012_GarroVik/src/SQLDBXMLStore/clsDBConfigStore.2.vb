Imports Garrovik.ObjectData
Imports MySql.Data.MySqlClient

Namespace SQLDBXMLStore
    ''' <summary>
    ''' Connector for the configuration store. Both constructors end by calling init, so the
    ''' table-name map and the list of tables to check are always filled.
    ''' </summary>
    Public Class clsDBConfigStore
        Inherits clsDBConnector

        ''' <summary>
        ''' Create a new instance of a Databasecontroller for the configuration store based on a given DB connection string
        ''' </summary>
        ''' <param name="oSessionData">Current Session data</param>
        ''' <param name="sConnectionString">DB connection string</param>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal sConnectionString As String)
            MyBase.New(oSessionData)
            Me.ConnectionString = sConnectionString
            Me.init()
        End Sub

        ''' <summary>
        ''' Create a new instance of a Databasecontroller for the configuration store based on given DB information
        ''' </summary>
        ''' <param name="oSessionData">Current Session data</param>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal sDBSource As String, ByVal sDBUser As String, ByVal sDBPWD As String)
            MyBase.New(oSessionData)
            ' The database name is fixed. If building the connection string throws, it is left
            ' empty and init still runs.
            Dim sDatabase As String = "config_store"
            Try
                Me.ConnectionString = String.Format("Database={0};Data Source={1};User Id={2};Password={3}", _
                                                    sDatabase, sDBSource, sDBUser, sDBPWD)
            Catch e As Exception
                Me.ConnectionString = ""
            End Try
            Me.init()
        End Sub

        ''' <summary>
        ''' Every table registered here is also added to Tables2Check. Dictionary.Add throws on a
        ''' duplicate key, so this must run only once per instance.
        ''' </summary>
        Private Sub init()
            Me.TableNames = New Generic.Dictionary(Of enTableNames, String)
            Me.Tables2Check = New Generic.List(Of enTableNames)
            Me.TableNames.Add(enTableNames.Config, "config")
            Me.Tables2Check.Add(enTableNames.Config)
            Me.TableNames.Add(enTableNames.ConfigData, "configdata")
            Me.Tables2Check.Add(enTableNames.ConfigData)
        End Sub

    End Class
End Namespace
