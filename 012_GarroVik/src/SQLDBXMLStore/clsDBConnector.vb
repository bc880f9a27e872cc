Imports Garrovik.Tools.Logging
Imports Garrovik.Tools.Utilities
Imports Garrovik.Logging
Imports MySql.Data.MySqlClient
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports MySql.Data

Namespace SQLDBXMLStore
''' <summary>
''' This base class works against the MySQL tables that connect has checked. getTableName reads
''' oDBStructure, and only connect creates it, so connect must run before select, insert, update or
''' delete. Subclasses must fill TableNames and Tables2Check before calling connect.
''' </summary>
Public MustInherit Class clsDBConnector
    Inherits clsDBXMLStore

#Region " properties "
    ''' <summary>
    ''' connection object 
    ''' </summary>
    ''' <remarks></remarks>
    Private oConnection As MySqlConnection

    ''' <summary>
    ''' tablenames dictionary for better maintenance
    ''' </summary>
    ''' <remarks></remarks>
    Private dicTableNames As Dictionary(Of enTableNames, String)

    ''' <summary>
    ''' list with all tables need to be checked
    ''' </summary>
    ''' <remarks></remarks>
    Private lstTables2Check As List(Of enTableNames)

    ''' <summary>
    ''' object for database table structure
    ''' </summary>
    ''' <remarks></remarks>
    Private oDBStructure As clsSQLDatabase

    ''' <summary>
    ''' object for table structure
    ''' </summary>
    ''' <remarks></remarks>
    Private oTableStructure As clsSQLTable

    ''' <summary>
    ''' object for column structure
    ''' </summary>
    ''' <remarks></remarks>
    Private oColumnStructure As clsSQLTableColumn

    ''' <summary>
    ''' flag for read the tablecolumns
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_READ_TABLECOLUMNS As Boolean = False

    ''' <summary>
    ''' connect and log inserts build their connections from this value, so ConnectionString must be
    ''' set before connect to take effect.
    ''' </summary>
    Private strConnString As String = "Database=param_intern;Data Source=paramdb.example;User Id=YOUR_USER;Password=YOUR_PASSWORD"

    ''' <summary>
    ''' createT hands this session to every loaded object that has a property of the session type.
    ''' </summary>
    Sub New(oSessionData As Garrovik.ObjectData.ISessionData)
        SessionData = oSessionData
    End Sub

    ''' <summary>
    ''' access to the connection string 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property ConnectionString() As String
        Get
            ConnectionString = strConnString
        End Get
        Set(ByVal value As String)
            strConnString = value
        End Set
    End Property

    ''' <summary>
    ''' access to the connection object
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property Connection() As MySqlConnection
        Get
            ' connect replaces this object, so a connection set here only lasts until the next
            ' connect.
            Connection = oConnection
        End Get
        Set(ByVal value As MySqlConnection)
            oConnection = value
        End Set
    End Property

    ''' <summary>
    ''' access to retrieve a database table name based on entname 
    ''' due to changes in structure or version
    ''' </summary>
    ''' <param name="enTableName">entity name of the table</param>
    ''' <value></value>
    ''' <returns>name of table in databse</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property TableName(ByVal enTableName As enTableNames) As String
        Get
            ' An enum value missing from the dictionary throws KeyNotFoundException.
            TableName = dicTableNames.Item(enTableName)
        End Get
    End Property

    ''' <summary>
    ''' dictionary of tablenames
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property TableNames() As Dictionary(Of enTableNames, String)
        Get
            TableNames = dicTableNames
        End Get
        Set(ByVal value As Dictionary(Of enTableNames, String))
            dicTableNames = value
        End Set
    End Property

    ''' <summary>
    ''' list of tables to check
    ''' if one is missing an error will be thrown
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Property Tables2Check() As List(Of enTableNames)
        Get
            Tables2Check = lstTables2Check
        End Get
        Set(ByVal value As List(Of enTableNames))
            lstTables2Check = value
        End Set
    End Property

#End Region

#Region "methods"
    ''' <summary>
    ''' create a live connection to the database
    ''' </summary>
    ''' <returns>true if there's a live connection, false if not</returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function connect() As Boolean
        Dim command As MySqlCommand
        Dim oReader As MySqlDataReader
        Dim strSql As String

        'init database
        oDBStructure = New clsSQLDatabase

        'init mysql connection 
        oConnection = New MySqlConnection(strConnString)
        command = New MySqlCommand

        ' Every table is checked with its own open and close. The first entry missing from the
        ' dictionary, or the first failing query, returns False. Tables already added stay in
        ' oDBStructure. An empty list returns True with an empty structure.
        For Each enTable As enTableNames In lstTables2Check

            If (dicTableNames.ContainsKey(enTable) = True) Then
                Dim strTablename As String

                'get tablename with enum
                strTablename = dicTableNames(enTable)

                'build sql string
                strSql = "SELECT * FROM " & strTablename & " where 1 = 2"

                'init sql command
                command = New MySqlCommand(strSql)
                command.Connection = oConnection

                Try
                    ' open connection
                    command.Connection.Open()

                    'execute sql and return the data
                    oReader = command.ExecuteReader()
                    'create new database table
                    oTableStructure = New clsSQLTable
                    'read table schema from mysql and append it to ObjectData.Database  tables collection 
                    oTableStructure = readSchemaTable(oReader)
                    ' The table is stored with its enum so that it can be found again by entity
                    ' rather than by its database name.
                    oTableStructure.TableNameEnum = enTable
                    'add table to database 
                    oDBStructure.addTable(oTableStructure)

                Catch ex As MySqlException
                    ' Each known error number gets its own user text. Every case falls through to
                    ' Return False, so the user sees at most one dialog per connect.
                    Select Case ex.Number
                        Case 0
                            clsHandledExceptionReport.showDialog("Database-Connection is not available", _
                                                                 "Can't connect to server or table doesn't exist " & strTablename _
                                                                 & vbNewLine & _
                                                                 "ConfigTool starts now with local XML configuation files", _
                                                                 "Check connection to database/network. You could also work with your local XML configuation files. " & _
                                                                 "(" & strTablename & ")", "MySQL-Error: " & ex.Number, "ConfigTool has encountered a problem", MessageBoxButtons.OK, MessageBoxIcon.Warning, clsHandledExceptionReport.UserErrorDefaultButtonEnum.BUTTON1)

                        Case 1042
                            clsHandledExceptionReport.showDialog("Database-Connection is not available", _
                                                                 "Can't connect to server. ConfigTool starts now with local XML configuation files", _
                                                                 "Check connection to database/network. You could also work with your local XML configuation files. " & _
                                                                 "(" & strTablename & ")", "MySQL-Error: " & ex.Number, "ConfigTool has encountered a problem", MessageBoxButtons.OK, MessageBoxIcon.Warning, clsHandledExceptionReport.UserErrorDefaultButtonEnum.BUTTON1)

                        Case 1045
                            clsHandledExceptionReport.showDialog("Database-Connection is not available", _
                                                                 "Invalid username or password. ConfigTool startsnow  with local XML configuation files", _
                                                                 "Check connection to database/network. You could also work with your local XML configuation files. " & _
                                                                 "(" & strTablename & ")", "MySQL-Error: " & ex.Number, "ConfigTool has encountered a problem", MessageBoxButtons.OK, MessageBoxIcon.Warning, clsHandledExceptionReport.UserErrorDefaultButtonEnum.BUTTON1)

                        Case 1146
                            clsHandledExceptionReport.showDialog("Database-Connection is not available", _
                                                                 "Table doesn't exist " & strTablename & ControlChars.NewLine & " ConfigTool starts now with local XML configuation files", _
                                                                 "Check connection to database/network. You could also work with your local XML configuation files. " & _
                                                                 "(" & strTablename & ")", "MySQL-Error: " & ex.Number, "ConfigTool has encountered a problem", MessageBoxButtons.OK, MessageBoxIcon.Warning, clsHandledExceptionReport.UserErrorDefaultButtonEnum.BUTTON1)

                        Case Else
                            clsHandledExceptionReport.showDialog("Database-Connection is not available", _
                                                                 "You could not work with actual data from database. ConfigTool starts now with local XML configuation files", _
                                                                 "Check connection to database/network. You could also work with your local XML configuation files. " & _
                                                                 "(" & strTablename & ")", "MySQL-Error: " & ex.Number, "ConfigTool has encountered a problem", MessageBoxButtons.OK, MessageBoxIcon.Warning, clsHandledExceptionReport.UserErrorDefaultButtonEnum.BUTTON1)
                    End Select

                    Return False

                Catch ex As Exception
                    Return False

                Finally
                    ' close connection 
                    Try
                        command.Connection.Close()
                    Catch ex As Exception

                    End Try
                End Try
            Else
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' load table from MySQL
    ''' </summary>
    ''' <param name="strConnString">the connectrion string to the database</param>
    ''' <param name="tablename">the table name to load</param>
    ''' <returns>object of mysqldatareader</returns>
    ''' <remarks></remarks>
    Private Function getTable(strConnString As String, tablename As String) As MySqlDataReader
        Using connection As New MySqlConnection(strConnString)
            Dim command As New MySqlCommand("SELECT * FROM " & tablename, connection)
            connection.Open()
            getTable = command.ExecuteReader()
        End Using
    End Function

    ''' <summary>
    ''' read table schema from mysql
    ''' </summary>
    ''' <param name="oReader">object of mysqldatareader</param>
    ''' <returns>clsSQLTable object each time one table</returns>
    ''' <remarks></remarks>
    Private Function readSchemaTable(oReader As MySqlDataReader) As clsSQLTable
        'init table structure
        oTableStructure = New clsSQLTable
        Dim schemaTable As New DataTable
        Dim strTableName As String

        'read table schema from mysql
        schemaTable = oReader.GetSchemaTable

        ' Row 0 of the schema describes the first column. Its BaseTableName is the name the server
        ' reports, and getTableName later uses that name, not the dictionary entry. The table must
        ' have at least one column.
        oTableStructure.TableName = schemaTable.Rows(0).Item("BaseTableName")
        strTableName = oTableStructure.TableName

        Return oTableStructure
    End Function

    ''' <summary>
    ''' return database structure
    ''' </summary>
    ''' <returns>object of sql database</returns>
    ''' <remarks></remarks>
    Public Function getSchema() As clsSQLDatabase
        Return oDBStructure
    End Function

    ''' <summary>
    ''' checks if there's a connection to the database
    ''' </summary>
    ''' <returns>true if live, false if not</returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function isAlive() As Boolean
        'init var
        Dim boolStatus As Boolean = True
        ' Any exception, including the case where connect has not yet created a connection, gives
        ' False.
        Try
            'open connectionn
            oConnection.Open()
            'free connection from thread
            boolStatus = oConnection.Ping

        Catch ex As Exception
            'in case connection is not possible return false
            boolStatus = False
        Finally
            'close connection
            If oConnection IsNot Nothing Then
                oConnection.Close()
            End If
            'return value
            isAlive = boolStatus
        End Try
    End Function

    ''' <summary>
    ''' call buildt or custom stored procedure
    ''' </summary>
    ''' <param name="strStoredProcedureCommand">command string including stored procedure and params</param>
    ''' <returns>true = operation successful, false = operation failed </returns>
    ''' <remarks></remarks>
    Public Function callStoredProcedure(strStoredProcedureCommand As String) As Boolean
        Dim boolStatus As Boolean = False

        'init command
        Dim command As New MySqlCommand
        command = New MySqlCommand(strStoredProcedureCommand)
        command.Connection = oConnection

        ' The text runs as given. Only MySqlException becomes False, and other exceptions
        ' propagate after the connection is closed.
        Try
            ' open connection 
            oConnection.Open()
            ' execute sql command
            command.ExecuteNonQuery()
            boolStatus = True

        Catch ex As MySqlException
            'something went wrong
            boolStatus = False

        Finally
            'close connection 
            command.Connection.Close()

        End Try

        Return boolStatus
    End Function

    Public Overloads Overrides Sub disconnect()
        'close connection
        Try
            ' This does nothing if connect never created a connection.
            If Not (oConnection Is Nothing) Then
                oConnection.Close()
            End If
        Catch ex As MySqlException

        End Try
    End Sub

    Public Overloads Overrides Function [select](Of T As New)(ByVal oWhereIDClauseObjArr As ArrayList, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As List(Of T)
        Dim strWhere As String = ""
        Dim strWhereClauseUnion As String = " AND "
        Dim lstWhereClause As New ArrayList
        Dim intIndex As Integer = 0
        ' Relation types are matched to the condition objects by position. Objects without a
        ' relation type use DefaultRelation. For example, two conditions give " WHERE a = '1' AND
        ' b IS NULL". If no condition remains, every row is returned.
        For Each oWhereIDClauseObj In oWhereIDClauseObjArr
            'define default relationtype
            Dim argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation
            'use relationtype if set from caller function
            If argRelationTypes IsNot Nothing AndAlso argRelationTypes.GetLength(0) > intIndex Then
                argRelationType = argRelationTypes(intIndex)
            End If
            strWhere = getWhereClause(Of T, Object)(oWhereIDClauseObj, argRelationType)
            If Not String.IsNullOrEmpty(strWhere) Then
                lstWhereClause.Add(strWhere)
            End If
            intIndex += 1
        Next
        strWhere = ""
        If lstWhereClause.Count > 0 Then
            Dim intIndex2 As Integer = 0
            strWhere = " WHERE "
            For Each strWhereClause As String In lstWhereClause
                intIndex2 += 1
                strWhere += strWhereClause
                If intIndex2 < lstWhereClause.Count Then
                    strWhere += strWhereClauseUnion
                End If
            Next
        End If
        Return [select](Of T)(strWhere)
    End Function

    Public Overloads Overrides Function [select](Of T As New, U)(ByVal oWhereIDClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As List(Of T)
        Dim strWhere As String = getWhereClause(Of T, U)(oWhereIDClauseObj, argRelationType)
        If String.IsNullOrEmpty(strWhere) Then
            strWhere = ""
        Else
            strWhere = " WHERE " & strWhere
        End If
        Return [select](Of T)(strWhere)
    End Function

    Public Overloads Overrides Function [select](Of T As New)(Optional ByVal strWhereClause As String = "") As List(Of T)
        Dim strSql As String
        Dim strOrderBy As String = ""
        Dim cmd As New MySqlCommand
        Dim oReader As MySqlDataReader
        Dim lstReturn As New List(Of T)
        Dim type As Type

        'init sql command
        strSql = "SELECT * FROM "
        type = GetType(T)
        'check if a property with the type T has a property Order
        If (type.GetProperty("Order") IsNot Nothing) Then
            'if yes, add a order by sql clause
            strOrderBy = " Order by "
            'read fieldname from clsFieldDescriptorAttribute only if the property is defined
            strOrderBy &= CType(type.GetProperty("Order").GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)(0), clsFieldDescriptorAttribute).FieldName
        End If

        'get tablename
        strSql &= getTableName(Of T)()
        ' The where text is appended as it is, so it must be empty or begin with " WHERE ".
        strSql &= strWhereClause
        strSql &= strOrderBy

        cmd = New MySqlCommand(strSql)
        'add the connection object
        cmd.Connection = oConnection

        Try
            'open connection
            oConnection.Open()

            'read table rows
            oReader = cmd.ExecuteReader

            'create classes from read datasets and add to the list
            While (oReader.Read)
                lstReturn.Add(createT(Of T)(oReader))
            End While

            'close connection
            cmd.Connection.Close()

        Catch ex As MySqlException
            ' Errors are logged and shown, and the rows read up to that point are still returned.
            ' The result is never Nothing.
            Garrovik.Tools.Logging.clsHandledExceptionReport.logLog(New clsLog("ConfigTool", enLogType.NOTICE, enLogStatus.NOK, "Database Error", ex.ToString, True), _
                                                                    "Database Error - Database could not be used", "If this problem persists please check if a new version of ConfigTool is released.", "You can start ConfigTool in SAFEMODE via the provided link or with the command line parameter /safemode to check for online updates, visit our homepage or contact your GARROVIK contact person to get the new ConfigTool release.", "ConfigTool has encountered a problem", ex, True, True, MessageBoxButtons.OK, MessageBoxIcon.Hand, "")
        Catch ex As Exception
            Garrovik.Tools.Logging.clsHandledExceptionReport.logLog(New clsLog("ConfigTool", enLogType.NOTICE, enLogStatus.NOK, "Database Error", ex.ToString, True), _
                                                                    "Database Error - Database could not be used", "If this problem persists please check if a new version of ConfigTool is released.", "You can start ConfigTool in SAFEMODE via the provided link or with the command line parameter /safemode to check for online updates, visit our homepage or contact your GARROVIK contact person to get the new ConfigTool release.", "ConfigTool has encountered a problem", ex, True, True, MessageBoxButtons.OK, MessageBoxIcon.Hand, "")

        Finally
            'close connection
            If cmd.Connection.State = ConnectionState.Open Then
                cmd.Connection.Close()
            End If
        End Try

        'return list
        [select] = lstReturn
    End Function

    Public Overloads Overrides Function update(Of T)(ByVal oDataObject As T) As Boolean
        'get properties from T
        Dim pis() As PropertyInfo = GetType(T).GetProperties()
        'init boolean
        Dim boolStatus As Boolean
        'init sql command
        Dim cmd As New MySqlCommand
        Dim strSql As String = "UPDATE "
        Dim strWhereClause As String = ""
        Dim strColumnName As String = ""
        Dim strValue As String = ""
        Dim strType As String = Chr(34)
        Dim fieldType As Type
        Dim strSetClause As String = ""

        strSql &= getTableName(Of T)()
        strSql &= " SET "

        'loop over all properties and look for that with attribute clsFieldDescriptorAttribute
        For Each pi In pis
            'get all custom attributes
            Dim caFields() As Object = pi.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)

            For Each oCustomAttribute In caFields
                'this property has an informative attribute :)
                If TypeOf oCustomAttribute Is clsFieldDescriptorAttribute Then
                    'convert the attribute
                    Dim fdaInfo As clsFieldDescriptorAttribute = DirectCast(oCustomAttribute, clsFieldDescriptorAttribute)

                    'read the column name in database
                    strColumnName = fdaInfo.FieldName.ToString

                    ' A missing value, or an ID field holding -1, is written as unquoted SQL null.
                    If pi.GetValue(oDataObject, Nothing) IsNot Nothing Then
                        'read the value
                        strValue = pi.GetValue(oDataObject, Nothing).ToString

                        'check if this column value is a id field and the primarykey is -1 => if yes set null
                        If (fdaInfo.IsID And strValue = "-1") Then
                            strValue = "null"
                        End If
                    Else
                        strValue = "null"
                    End If

                    fieldType = fdaInfo.FieldType

                    ' Strings and integers are put in double quotes. Dates are converted to MySQL
                    ' format and put in single quotes, booleans go unquoted as 1 or 0.
                    If fieldType Is GetType(String) Then
                        strType = Chr(34)
                    ElseIf fieldType Is GetType(Integer) Then
                        strType = Chr(34)
                    ElseIf fieldType Is GetType(Date) Then
                        strValue = clsConvert.convertDateTimeToMySQLFormat(strValue)
                        strType = "'"
                    ElseIf fieldType Is GetType(Boolean) Or fieldType Is GetType(Nullable(Of Boolean)) Then
                        ' Booleans are sent unquoted as 1 or 0, as insert writes them.
                        strType = ""
                        If strValue.ToLower = "True".ToLower Then
                            strValue = "1"
                        ElseIf strValue.ToLower = "False".ToLower Then
                            strValue = "0"
                        End If
                    Else
                        strType = Chr(34)
                    End If

                    ' A quoted null would be stored as text, so null loses its quotes.
                    If strValue = "null" Then
                        strType = ""
                    End If

                    'escape quoted values
                    If strType <> "" Then
                        strValue = MySqlHelper.EscapeString(strValue)
                    End If

                    If strSetClause <> "" Then
                        strSetClause &= ", "
                    End If

                    strSetClause &= strColumnName & " = " & strType & strValue & strType

                End If
            Next

        Next

        'check if there's any update need to be done
        If strSetClause = "" Then
            Return False
        Else
            strSql &= strSetClause
        End If

        strSql &= " WHERE "

        'get primary key where clause
        strWhereClause = getPrimaryKeyWhereClause(oDataObject)

        'check if there's any where clause need to be applied
        If strWhereClause = "" Then
            Return False
        Else
            strSql &= strWhereClause
        End If

        cmd = New MySqlCommand(strSql)
        'add connection object
        cmd.Connection = oConnection

        Try
            'open connection
            oConnection.Open()
            'execute the update command
            cmd.ExecuteNonQuery()
            'mark db operation sucessful
            boolStatus = True

        Catch ex As MySqlException
            'something went wrong
            boolStatus = False

        Finally
            'close connection
            cmd.Connection.Close()

        End Try

        Return boolStatus
    End Function

    Public Overloads Overrides Function delete(Of T)(ByVal oDataObject As T) As Boolean
        'init command
        Dim cmd As New MySqlCommand
        'init return value
        Dim boolStatus As Boolean
        'init sql string
        Dim strSql As String = "DELETE FROM "
        Dim strWhereClause As String = ""

        strSql &= getTableName(Of T)()
        strSql &= " WHERE "

        'get primary key where clause
        strWhereClause = getPrimaryKeyWhereClause(oDataObject)

        'check if there's any where clause need to be applied
        If strWhereClause = "" Then
            Return False
        Else
            strSql &= strWhereClause
        End If

        'init sql command
        cmd = New MySqlCommand(strSql)
        'add connection object
        cmd.Connection = oConnection

        Try
            ' open connection 
            oConnection.Open()
            ' execute sql command
            cmd.ExecuteNonQuery()
            'no exeption? > delete successful
            boolStatus = True
        Catch ex As MySqlException
            'something went wrong
            boolStatus = False
        Finally
            'close connection
            cmd.Connection.Close()
        End Try

        Return boolStatus
    End Function

    Public Overloads Overrides Function insert(Of T)(ByVal oDataObject As T) As Boolean
        ' The new ID that insert reports is discarded by this overload.
        Return insert(Of T)(oDataObject, Nothing)
    End Function


    ''' <summary>
    ''' insert a dataobject into database
    ''' </summary>
    ''' <typeparam name="T">type of the dataobject to insert</typeparam>
    ''' <param name="oDataObject">dataobject instance to insert</param>
    ''' <param name="intNewID">new id will be returned, if else parameter is passed -1 will be returned</param>
    ''' <returns>true if inserted, false if not</returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function insert(Of T)(ByVal oDataObject As Object, ByRef intNewID As Integer) As Boolean

        'geting the type of T
        Dim typeT As Type = GetType(T)

        'get properties from T
        Dim pis() As PropertyInfo = typeT.GetProperties()

        'init return value
        Dim boolStatus As Boolean

        'init sql command
        Dim cmd As New MySqlCommand

        'init mysqlconnection
        Dim cnInsert As MySqlConnection

        'init var
        Dim strColumnName As String = ""
        Dim strValue As String = ""
        Dim strType As String = Chr(34)
        Dim fieldType As Type

        Dim strSql As String = "INSERT INTO "
        Dim strSqlColumns As String = ""
        Dim strSqlValues As String = ""
        Dim strInsertTableName As String = ""

        ' Log records get their own new connection and never share the state of oConnection. ILog
        ' and clsGeneralLog are written through clsLog's mapping and table.
        If (typeT Is GetType(Garrovik.Logging.clsLog)) Then
            cnInsert = New MySqlConnection(strConnString)
        ElseIf (typeT Is GetType(ILog) Or typeT Is GetType(clsGeneralLog)) Then
            Return insert(Of clsLog)(oDataObject, intNewID)
        Else
            cnInsert = oConnection
        End If

        strInsertTableName = getTableName(Of T)()
        strSql &= strInsertTableName

        For Each pi In pis

            'geting custom attributes
            Dim caFields() As Object = pi.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)

            'enumarete attributes
            For Each oCustomAttribute In caFields

                'check if object is a attribute
                If TypeOf oCustomAttribute Is clsFieldDescriptorAttribute Then
                    'convert the attribute
                    Dim fdaInfo As clsFieldDescriptorAttribute = DirectCast(oCustomAttribute, clsFieldDescriptorAttribute)

                    'read the column name in database
                    strColumnName = fdaInfo.FieldName.ToString

                    'check if property has a value
                    If pi.GetValue(oDataObject, Nothing) IsNot Nothing Then
                        'read the value
                        strValue = pi.GetValue(oDataObject, Nothing).ToString

                        'check if this column value is a id field and the primarykey is -1 => if yes set null
                        If (fdaInfo.IsID And strValue = "-1") Then
                            strValue = "null"
                        End If
                    Else
                        'set null if no value available
                        strValue = "null"
                    End If

                    ' An empty text becomes SQL null for every field type.
                    If strValue.ToString = "" Then
                        strValue = "null"
                    End If

                    'check if attribute is a primary key
                    If fdaInfo.PrimaryKey = True Then
                        'get new id
                        intNewID = getNewMaxID(fdaInfo.FieldName.ToString, strInsertTableName)
                        strValue = intNewID.ToString
                    End If

                    'read field_type from clsFieldDescriptorAttribute
                    fieldType = fdaInfo.FieldType

                    ' Double quotes are removed entirely before escaping. For example, the text a
                    ' "b" is stored as a b.
                    If fieldType Is GetType(String) Then
                        If strValue.Contains(Chr(34)) Then
                            strValue = strValue.Replace(Chr(34), "")
                        End If
                        strType = Chr(34)
                    ElseIf fieldType Is GetType(Integer) Or fieldType Is GetType(Nullable(Of Integer)) Then
                        strType = Chr(34)
                    ElseIf fieldType Is GetType(Decimal) Or fieldType Is GetType(Nullable(Of Decimal)) Then
                        ' A comma is turned into the decimal point MySQL expects. For example,
                        ' "3,5" becomes 3.5.
                        strValue = strValue.Replace(",", ".")
                    ElseIf fieldType Is GetType(Double) Or fieldType Is GetType(Nullable(Of Double)) Then
                        strValue = strValue.Replace(",", ".")
                    ElseIf fieldType Is GetType(Boolean) Or fieldType Is GetType(Nullable(Of Boolean)) Then
                        ' Booleans are sent unquoted as 1 or 0. Any other text passes through
                        ' unchanged.
                        strType = ""
                        If strValue.ToLower = "True".ToLower Then
                            strValue = "1"
                        ElseIf strValue.ToLower = "False".ToLower Then
                            strValue = "0"
                        End If
                    ElseIf fieldType Is GetType(Char) Or fieldType Is GetType(Nullable(Of Char)) Then
                        ' A Char of code 0 is stored as null. safeRead turns an empty column back
                        ' into code 0, so null and empty stay the same after a round trip.
                        If Asc(strValue) = 0 Then
                            strValue = "null"
                        Else
                            strType = Chr(34)
                        End If
                    ElseIf fieldType Is GetType(Byte) Or fieldType Is GetType(Nullable(Of Byte)) Then
                        ' Bytes are written as an unquoted bit literal b'...'.
                        strType = ""
                        If strValue <> "" And strValue <> "null" Then
                            strValue = "b'" & clsConvert.convertByte2BitsString(CByte(strValue)) & "'"
                        End If
                    ElseIf fieldType Is GetType(DateTime) Then
                        strType = "'"
                        If strValue <> "" And strValue <> "null" Then
                            strValue = clsConvert.convertDateTimeToMySQLFormat(strValue)
                        End If
                    Else
                        strType = Chr(34)
                    End If

                    ' This check must come after the type handling, since those branches can set
                    ' "null" or change the quote. A quoted null would be stored as the text
                    ' "null".
                    If (strValue = "null") Then
                        strType = ""
                    End If

                    'escape quoted values
                    If strType <> "" Then
                        strValue = MySqlHelper.EscapeString(strValue)
                    End If

                    'set comma between columns
                    If strSqlColumns <> "" Then
                        strSqlColumns &= ","
                        strSqlValues &= ","
                    End If
                    'adding columns to sql string
                    strSqlColumns &= strColumnName
                    'adding values to sql string
                    strSqlValues &= strType & strValue & strType
                End If
            Next

        Next

        ' A type without any attributed property produces no statement.
        If strSqlColumns = "" Or strSqlValues = "" Then
            Return False
        End If
        strSql &= " (" & strSqlColumns & ")"
        strSql &= " VALUES (" & strSqlValues & ")"
        cmd = New MySqlCommand(strSql)
        cmd.Connection = cnInsert

        Try
            'open connection
            cnInsert.Open()

            'execute command
            cmd.ExecuteNonQuery()
            boolStatus = True

        Catch ex As MySqlException
            'something went wrong
            boolStatus = False
        Finally
            'close connection
            cmd.Connection.Close()
        End Try

        Return boolStatus
    End Function

    ''' <summary>
    ''' create where clause for searching, updating and deleting datasets
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="oDataObject"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getPrimaryKeyWhereClause(Of T)(ByVal oDataObject As T) As String
        Dim pis() As PropertyInfo = GetType(T).GetProperties()
        Dim strColumn As String = "ID"
        Dim strValue As String = ""
        Dim strSql As String = ""

        For Each pi In pis
            'get all custom attributes
            Dim caFields() As Object = pi.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)

            For Each oCustomAttribute In caFields
                'this property has an informative attribute :)
                If TypeOf oCustomAttribute Is clsFieldDescriptorAttribute Then
                    'convert the attribute
                    Dim fdaInfo As clsFieldDescriptorAttribute = DirectCast(oCustomAttribute, clsFieldDescriptorAttribute)

                    ' Every primary-key property with a value other than -1 adds a condition, and
                    ' several keys are joined with AND. For example: K1 = '3' AND K2 = '7'. An
                    ' empty result means the object has no key yet.
                    If fdaInfo.PrimaryKey Then
                        strColumn = fdaInfo.FieldName
                        If pi.GetValue(oDataObject, Nothing) IsNot Nothing Then
                            strValue = pi.GetValue(oDataObject, Nothing).ToString
                            If strValue <> "-1" Then
                                If (strSql = "") Then
                                    strSql &= strColumn & " = '" & MySqlHelper.EscapeString(strValue) & "'"
                                Else
                                    strSql &= " AND " & strColumn & " = '" & MySqlHelper.EscapeString(strValue) & "'"
                                End If
                            End If

                        End If
                    End If

                End If
            Next
        Next

        Return strSql
    End Function

    ''' <summary>
    ''' get new max id 
    ''' </summary>
    ''' <param name="strColumnName">the column name</param>
    ''' <param name="strTableName">the table name</param>
    ''' <returns>maximal ID</returns>
    ''' <remarks>return -1 if no tablename was given</remarks>
    Private Function getNewMaxID(ByVal strColumnName As String, ByVal strTableName As String) As Integer
        'init max id
        Dim intMaxID As Integer = -1

        'init sqlcommand
        Dim cmdMaxID As New MySqlCommand

        'init datareader
        Dim oReader As MySqlDataReader = Nothing

        'init var
        Dim strSQL As String = ""

        'check tablename
        If strTableName = "" Then
            getNewMaxID = -1
            Exit Function
        End If

        'check column id
        If strColumnName = "" Then
            strColumnName = "ID"
        End If

        'init command
        strSQL = "SELECT MAX(" & strColumnName & ")" & strColumnName & " FROM " & strTableName
        cmdMaxID = New MySqlCommand(strSQL)
        cmdMaxID.Connection = oConnection

        Try
            'open connection
            If oConnection.State <> ConnectionState.Open Then
                oConnection.Open()
            End If

            'execute sql
            oReader = cmdMaxID.ExecuteReader

            ' MAX over an empty table returns NULL, which becomes 1. Otherwise the result is the
            ' current maximum plus one.
            If oReader.Read Then
                'check if column has a value
                Dim intValue As Object = oReader.Item(strColumnName)
                If intValue IsNot Nothing AndAlso intValue IsNot DBNull.Value Then
                    intMaxID = CInt(intValue)
                    intMaxID += 1
                Else
                    intMaxID = 1
                End If
            End If

        Catch ex As MySqlException
            'something went wrong
            getNewMaxID = 0
            ' Exit Function inside a Catch still runs the Finally, so the connection is closed and
            ' the caller gets 0.
            Exit Function
        Catch
            'don't care
        Finally
            'close connection
            cmdMaxID.Connection.Close()
        End Try

        getNewMaxID = intMaxID
    End Function

    Private Function getWhereClause(Of T As New, U)(ByVal oWhereIDClauseObj As U, ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType) As String

        Dim objType As Type = GetType(T)
        Dim idObjType As Type = GetType(U)

        ' A Nothing condition object yields an empty string, not Nothing.
        If (oWhereIDClauseObj Is Nothing) Then Return ""

        ' This test is always true, so the runtime type of the condition object always replaces U.
        ' An argument typed As Object is then still matched by its real properties.
        If (TypeOf idObjType Is Object) Then
            idObjType = oWhereIDClauseObj.GetType()
        End If

        Dim FKField As String = ""
        Dim KEYField As String = ""
        Dim foundFKAttribute As Boolean = False
        ' Foreign-key links are read from private Shared fields of T. The first attribute with
        ' scope ANY or DB, the requested relation type and a key property on the condition object,
        ' whose descriptor has the same TableName, decides FK and key.
        For Each fieldInfo In objType.GetFields(BindingFlags.Static Or BindingFlags.NonPublic)
            'get all custom attributes
            Dim caFields() As Object = fieldInfo.GetCustomAttributes(GetType(clsFieldDescriptorFKAttribute), False)
            For Each oCustomAttribute In caFields
                'this property has an informative attribute :)
                If TypeOf oCustomAttribute Is clsFieldDescriptorFKAttribute Then
                    Dim fdaInfo As clsFieldDescriptorFKAttribute = DirectCast(oCustomAttribute, clsFieldDescriptorFKAttribute)
                    'check if relationtype in the FK-Attribute publish the right scope
                    If (fdaInfo.Scope = clsFieldDescriptorFKAttribute.enScope.ANY Or fdaInfo.Scope = clsFieldDescriptorFKAttribute.enScope.DB) Then
                        'check if FK-Attribute has the right relationtype
                        If fdaInfo.RelationType = argRelationType Then
                            'check if idObjtype name is not equal to the key object name, skip this field
                            If idObjType.GetProperty(fdaInfo.Key.ToString) Is Nothing Then
                                ' Exit For leaves only the attribute loop, so the search goes on
                                ' with the next field.
                                Exit For
                            End If

                            Dim caIDFields() As Object = idObjType.GetProperty(fdaInfo.Key.ToString).GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                            For Each oIDCustomAttribute In caIDFields
                                Dim pIDInfo As clsFieldDescriptorAttribute = CType(oIDCustomAttribute, clsFieldDescriptorAttribute)
                                If (fdaInfo.TableName = pIDInfo.TableName) Then
                                    FKField = fdaInfo.Foreignkey.ToString
                                    KEYField = fdaInfo.Key.ToString
                                    foundFKAttribute = True
                                    ' GoTo leaves both loops at once. The test at exitloop then
                                    ' ends the field loop.
                                    GoTo exitloop
                                End If
                            Next

                            Exit For
                        End If
                    End If
                End If
            Next
exitloop:
            If (foundFKAttribute) Then
                Exit For
            End If
        Next

        Dim strKeyFieldValue As String = ""

        Dim idObj As PropertyInfo = idObjType.GetProperty(KEYField)
        ' If no attribute matched, KEYField is empty and Nothing is returned. The select overload
        ' that takes a list drops such conditions.
        If idObj Is Nothing Then Return Nothing

        ' The key property must hold a value here.
        strKeyFieldValue = idObj.GetValue(oWhereIDClauseObj, Nothing).ToString
        Dim strSql = ""
        strSql &= FKField

        ' Keys 0, -1 and empty mean no parent record, so they become IS NULL instead of a
        ' comparison.
        If (strKeyFieldValue = "0" Or strKeyFieldValue = "-1" Or strKeyFieldValue = "") Then
            strSql &= " IS NULL"
        Else
            strSql &= " = "
            strSql &= "'" & MySqlHelper.EscapeString(strKeyFieldValue) & "'"
        End If
        Return strSql
    End Function

    ''' <summary>
    ''' get tablename
    ''' </summary>
    ''' <typeparam name="T">the object type</typeparam>
    ''' <returns>tablename</returns>
    ''' <remarks></remarks>
    Private Function getTableName(Of T)() As String
        'init tablename
        Dim strTableName As String
        ' T returns an empty name when it has no clsClassDescriptorAttribut.
        Dim caFields() As Object = GetType(T).GetCustomAttributes(GetType(clsClassDescriptorAttribute), False)

        If (caFields.Length > 0) Then
            If TypeOf caFields(0) Is clsClassDescriptorAttribute Then

                'read attribute
                Dim cdaInfo As clsClassDescriptorAttribute = DirectCast(caFields(0), clsClassDescriptorAttribute)
                'get tablename
                strTableName = oDBStructure.getTable(cdaInfo.TableName).TableName
            Else
                strTableName = ""
            End If
        Else
            strTableName = ""

        End If

        Return strTableName
    End Function

    Private Function createT(Of T As New)(ByVal oReader As MySqlDataReader) As T
        Dim newT As T = Activator.CreateInstance(Of T)()
        Dim pis() As System.Reflection.PropertyInfo = GetType(T).GetProperties()

        ' Only writable properties are filled. An attributed property is set from the first
        ' clsFieldDescriptorAttribute. When safeRead gives Nothing, the property keeps the value
        ' from the constructor.
        For Each pi In pis.Where(Function(x) x.CanWrite = True).ToArray()
            'geting custom attributes
            Dim caFields() As Object = pi.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
            If (caFields IsNot Nothing AndAlso caFields.Count > 0) Then
                For Each oCustomAttribute In caFields
                    If (TypeOf oCustomAttribute Is clsFieldDescriptorAttribute) Then
                        Dim fdaInfo As clsFieldDescriptorAttribute = DirectCast(oCustomAttribute, clsFieldDescriptorAttribute)
                        Dim tmpObject As Object = safeRead(Of Object)(fdaInfo.FieldName, oReader, fdaInfo.DefaultValue, fdaInfo.FieldType, fdaInfo.TableName.ToString)
                        If (tmpObject Is Nothing) Then
                            Exit For
                        Else
                            pi.SetValue(newT, tmpObject, Nothing)
                        End If
                        Exit For
                    End If
                Next
            ElseIf GetType(Garrovik.ObjectData.ISessionData).IsAssignableFrom(pi.PropertyType) Then
                pi.SetValue(newT, SessionData, Nothing)
            End If
        Next
        createT = newT
    End Function

    ''' <summary>
    ''' Read column from the database and handle NULL/DBNull values
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="fieldname">Column name in database</param>
    ''' <param name="oReader">Reader wich holds the reading data of the database view/table</param>
    ''' <param name="defaultValue">If the field is NULL/DBNull this value will be used</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function safeRead(Of T)(ByVal fieldname As String, ByVal oReader As MySqlDataReader, _
                                                ByVal defaultValue As T, ByVal type As Type, ByVal sTableName As String) As T
        Dim tmp As Object
        Dim blockchar As Char
        ' A missing column is logged and shown, and the field then falls back to defaultValue.
        Try
            tmp = oReader(fieldname)
        Catch ex As Exception
            tmp = Nothing
            clsHandledExceptionReport.logLog(New clsLog(enLogType.NOTICE, enLogStatus.NOK, "SafeRead not successful.", "Could not find field name: " & fieldname, True), _
                                             "SafeRead not successful. Could not find field name: " & fieldname & " for " & sTableName, _
                                             "If this problem persists please check if a new version of ConfigTool is released.", _
                                             "You can start ConfigTool in SAFEMODE via the provided link or with the command line parameter /safemode to check for online updates, visit our homepage or contact your GARROVIK contact person to get the new ConfigTool release.", _
                                             "ConfigTool has encountered a problem", Nothing, True, True, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "")
        End Try

        If (type Is GetType(Integer?) Or type Is GetType(Integer)) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CInt(0)
                tmp = Nothing
            Else
                tmp = oReader.GetInt32(fieldname)
            End If
        ElseIf (type Is GetType(Boolean?) Or type Is GetType(Boolean)) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CBool(0)
                tmp = Nothing
            Else
                tmp = oReader.GetBoolean(fieldname)
            End If
        ElseIf (type Is GetType(Decimal?) Or type Is GetType(Decimal)) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CDec(0)
                tmp = Nothing
            Else
                tmp = oReader.GetDecimal(fieldname)
            End If
        ElseIf (type Is GetType(UInteger?) Or type Is GetType(UInteger)) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CUInt(0)
                tmp = Nothing
            Else
                tmp = oReader.GetUInt32(fieldname)
            End If
        ElseIf (type Is GetType(Byte?) Or type Is GetType(Byte)) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CByte(0)
                tmp = Nothing
            Else
                ' Values outside 0 to 255 make ChangeType throw an OverflowException, which this
                ' method does not catch.
                tmp = Convert.ChangeType(oReader.GetInt16(fieldname), TypeCode.Byte)
            End If
        ElseIf (type Is GetType(Byte())) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CByte(0)
                tmp = Nothing
            Else
                Try
                    Dim lnlen As Integer = tmp.length - 1
                    Dim btarData(lnlen) As Byte
                    tmp = oReader.GetBytes(oReader.GetOrdinal(fieldname), 0, btarData, 0, lnlen + 1)
                    tmp = btarData
                Catch ex As Exception
                    tmp = CByte(0)
                    tmp = Nothing
                End Try
            End If
        ElseIf (type Is GetType(Char?) Or type Is GetType(Char)) Then
            ' For Char, a NULL column keeps DBNull and so gets the default. An empty string gives
            ' code 0.
            If Not (tmp Is Nothing Or tmp Is DBNull.Value) Then
                Dim returnvalue As String = oReader.GetString(fieldname)
                If returnvalue.Length > 0 Then
                    tmp = returnvalue.Chars(0)
                Else
                    tmp = blockchar
                End If
            End If
        ElseIf (type Is GetType(Double?) Or type Is GetType(Double)) Then
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                tmp = CDbl(0)
                tmp = Nothing
            Else
                tmp = oReader.GetDouble(fieldname)
            End If
        End If

        Try

            ' Any NULL becomes defaultValue converted to T. Types not listed above, such as String
            ' and Date, reach ChangeType as the raw reader value.
            If (tmp Is Nothing Or tmp Is DBNull.Value) Then
                safeRead = CType(Convert.ChangeType(defaultValue, GetType(T)), T)
            ElseIf (type Is GetType(Byte())) Then
                safeRead = CType(tmp, T)
            Else
                safeRead = CType(Convert.ChangeType(tmp, GetType(T)), T)
            End If
        Catch ex As Exception
            clsHandledExceptionReport.logLog(New clsLog(enLogType.NOTICE, enLogStatus.NOK, "Could not convert DB-value to expected type", ex, True), _
                                             "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, "")
        End Try
    End Function

#End Region
End Class
End Namespace
