' Provides a base for data-access classes in which one DbProviderFactory, chosen from the
' connection string settings, creates every connection, command, adapter and parameter. Each
' ExecSQL method opens its own connection, runs a text command with an optional list of
' SqlParameter objects and closes the connection before returning. The exception is the reader
' methods, which leave the connection open and hand it to the returned reader. Stored-procedure ID
' allocation, Oracle LOB updates and a host-to-site-ID cache shared by all instances use the same
' factory and settings. The Connection, Command, Parameter and DataAdapter fields are overwritten
' by many methods, so they describe only the most recent call.
Imports System
Imports System.IO
Imports System.Web
Imports System.Text
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration
Imports Jallavik.Cms.Common
Imports System.Collections.Generic
Namespace DataIO
''' <summary>
''' MustInherit, so it is only used through derived classes, which reach the protected fields and
''' helpers directly.
''' </summary>
Public MustInherit Class EkDataAccess

#Region "Members"
	''' <summary>
	''' Set in the constructor to the full runtime type name, which is the derived class rather than
	''' EkDataAccess.
	''' </summary>
	Private m_strModuleName As String = ""
    ''' <summary> Holds the value of the SqlCommandTimeoutSeconds setting in the config file </summary>
    Private m_commandTimeout As Integer = 0
    Protected Shared IsStaging = Nothing
	''' <summary>
	''' Assigned only by the constructor that takes request information, and stays Nothing
	''' otherwise. GetSiteId dereferences it without a check, while allocateIDChunk falls back to a
	''' default when it is Nothing.
	''' </summary>
	Protected m_objRI As EkRequestInformation = Nothing
	Private ConnectionString As ConnectionStringSettings = Nothing
	''' <summary>
	''' Provider is fixed in the constructor. The four fields below it are replaced by the ExecSQL
	''' methods, SetUpAdapter and the parameter and command helpers.
	''' </summary>
	Protected Provider As DbProviderFactory = Nothing
	Protected Connection As DbConnection = Nothing
	Protected Command As DbCommand = Nothing
	Protected Parameter As DbParameter = Nothing
	Protected DataAdapter As DbDataAdapter = Nothing
    ''' <summary>
    ''' Prepended to the SQL text by the NoLock overload of ExecSQLReturnDR, so that batch reads
    ''' without taking shared locks and may see uncommitted rows.
    ''' </summary>
    Protected m_Isolation As String = "set transaction isolation level READ UNCOMMITTED;"
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Chains to the settings constructor first, so the provider already exists when m_objRI is
    ''' stored.
    ''' </summary>
    Sub New(ByVal ReqInfo As EkRequestInformation)
        Me.New(ReqInfo.ConnectionStringSettings)
        m_objRI = ReqInfo
    End Sub
	Sub New(ByVal connectionStringSettings As ConnectionStringSettings)
		MyBase.New()
		m_strModuleName = Me.GetType().ToString
		ConnectionString = connectionStringSettings
		' ProviderName must be an invariant name registered with DbProviderFactories, or
		' GetFactory throws and no instance is built.
		Provider = DbProviderFactories.GetFactory(ConnectionString.ProviderName)
		Command = Provider.CreateCommand
		DataAdapter = Provider.CreateDataAdapter
	End Sub
#End Region

	''' <summary>
	''' Wires a fresh connection, command and adapter together so that DataAdapter.Fill runs
	''' Command. The connection is left closed because Fill opens a closed connection itself and
	''' closes it afterwards.
	''' </summary>
	Protected Sub SetUpAdapter()
		Connection = Provider.CreateConnection
		Connection.ConnectionString = ConnectionString.ConnectionString
		Command = Provider.CreateCommand
		Command.Connection = Connection
		DataAdapter = Provider.CreateDataAdapter
		DataAdapter.SelectCommand = Command

	End Sub
	
	''' <summary>
	''' ByRef so the caller's variable is also cleared. For readers from ExecSQLReturnDR, closing
	''' the reader also closes its connection.
	''' </summary>
	Protected Sub CloseReader(ByRef objDR As DbDataReader)
		If Not IsNothing(objDR) Then
			objDR.Close()
			objDR = Nothing
		End If
	End Sub


#Region "ExecSQL"
    ''' <summary>
    ''' Returns an open reader whose connection closes when the reader is closed, so the caller must
    ''' close it, for example through CloseReader. An empty or whitespace-only SQL string fails in
    ''' ValidateSQL before any connection is created.
    ''' </summary>
    Public Function ExecSQLReturnDR(ByVal SQL As String, ByVal sqlParameters As List(Of SqlParameter)) As DbDataReader
        Dim objDR As DbDataReader = Nothing
        Dim objCMD As DbCommand = Nothing
        Try
            ValidateSQL(SQL)
            Connection = Provider.CreateConnection
            Connection.ConnectionString = ConnectionString.ConnectionString

            objCMD = Provider.CreateCommand
            objCMD.Connection = Connection

            ' SqlClient refuses a SqlParameter that already belongs to another command's
            ' collection, so each call needs its own freshly created parameter list.
            If (Not sqlParameters Is Nothing) Then
                For Each param As SqlParameter In sqlParameters
                    objCMD.Parameters.Add(param)
                Next
            End If

            Connection.Open()

            objCMD.CommandType = CommandType.Text
            objCMD.CommandText = SQL
            ' CloseConnection ties the connection's lifetime to the reader, which is why no
            ' Finally closes it here.
            objDR = objCMD.ExecuteReader(CommandBehavior.CloseConnection)

        Catch ex As System.Exception
            ' On failure the connection is closed here and the SQL text is written to the event
            ' log before the exception is handed to EkException.
            If objCMD IsNot Nothing Then objCMD.Connection.Close()
            EkException.WriteToEventLog(SQL, EventLogEntryType.Error)
            EkException.ThrowException(ex)
        End Try
        Return (objDR)
    End Function
    Public Function ExecSQLReturnDR(ByVal SQL As String) As DbDataReader
        Return ExecSQLReturnDR(SQL, Nothing)
    End Function
    ''' <summary>
    ''' When NoLock is False this simply delegates to the two-argument overload. When it is True it
    ''' repeats that logic with m_Isolation prepended.
    ''' </summary>
    Public Function ExecSQLReturnDR(ByVal SQL As String, ByVal NoLock As Boolean, ByVal sqlParameters As List(Of SqlParameter)) As DbDataReader
        Dim objDR As DbDataReader = Nothing
        Dim objCMD As DbCommand
        If (NoLock = False) Then
            objDR = ExecSQLReturnDR(SQL, sqlParameters)
        Else
            objCMD = Nothing
            Try
                ValidateSQL(SQL)
                ' Validation runs on the caller's text before the prefix is added. For example,
                ' "select 1" becomes "set transaction isolation level READ UNCOMMITTED;select 1".
                SQL = m_Isolation & SQL
                Connection = Provider.CreateConnection
                Connection.ConnectionString = ConnectionString.ConnectionString
                objCMD = Provider.CreateCommand
                objCMD.Connection = Connection

                If (Not sqlParameters Is Nothing) Then
                    For Each param As SqlParameter In sqlParameters
                        objCMD.Parameters.Add(param)
                    Next
                End If

                Connection.Open()

                objCMD.CommandType = CommandType.Text
                objCMD.CommandText = SQL
                objDR = objCMD.ExecuteReader(CommandBehavior.CloseConnection)

            Catch ex As Exception
                If objCMD IsNot Nothing Then objCMD.Connection.Close()
                EkException.WriteToEventLog(SQL, EventLogEntryType.Error)
                EkException.ThrowException(ex)
            End Try
        End If
        Return (objDR)
    End Function
    ''' <summary>
    ''' Runs a non-query and discards the affected-row count. The Finally block closes and disposes
    ''' the command whether or not execution succeeded.
    ''' </summary>
    Public Sub ExecSQL(ByVal SQL As String, Optional ByVal sqlParameters As List(Of SqlParameter) = Nothing)
        Dim cmd As DbCommand = Nothing
        Try
            ValidateSQL(SQL)
            Connection = Provider.CreateConnection
            Connection.ConnectionString = ConnectionString.ConnectionString
            cmd = Provider.CreateCommand
            cmd.Connection = Connection

            If (Not sqlParameters Is Nothing) Then
                For Each param As SqlParameter In sqlParameters
                    cmd.Parameters.Add(param)
                Next
            End If

            cmd.CommandType = CommandType.Text
            cmd.CommandText = SQL
            Connection.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            EkException.ThrowException(ex)
        Finally
            If cmd IsNot Nothing Then
                cmd.Connection.Close()
                cmd.Dispose()
            End If
            cmd = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as ExecSQL, but it returns the count from ExecuteNonQuery. The count stays 0 if
    ''' execution fails before the assignment.
    ''' </summary>
    Public Function ExecSQLReturnRowChanged(ByVal SQL As String, ByVal sqlParameters As List(Of SqlParameter)) As Integer
        Dim cmd As DbCommand = Nothing
        Dim rowsChanged As Integer = 0
        Try
            ValidateSQL(SQL)
            Connection = Provider.CreateConnection
            Connection.ConnectionString = ConnectionString.ConnectionString
            cmd = Provider.CreateCommand
            cmd.Connection = Connection

            If Not sqlParameters Is Nothing Then
                For Each param As SqlParameter In sqlParameters
                    cmd.Parameters.Add(param)
                Next
            End If
            cmd.CommandType = CommandType.Text
            cmd.CommandText = SQL

            Connection.Open()
            rowsChanged = cmd.ExecuteNonQuery()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If cmd IsNot Nothing Then
                cmd.Connection.Close()
                cmd.Dispose()
            End If
            cmd = Nothing
        End Try
        Return rowsChanged
    End Function
    ''' <summary>
    ''' Returns the first column of the first row, as given by ExecuteScalar, or Nothing when
    ''' execution does not reach the assignment.
    ''' </summary>
    Public Function ExecSQLReturnValue(ByVal SQL As String, Optional ByVal sqlParameters As List(Of SqlParameter) = Nothing) As Object
        Dim cmd As DbCommand = Nothing
        Dim objResult As Object = Nothing
        Try
            ValidateSQL(SQL)
            Connection = Provider.CreateConnection
            Connection.ConnectionString = ConnectionString.ConnectionString
            cmd = Provider.CreateCommand
            cmd.Connection = Connection

            If Not sqlParameters Is Nothing Then
                For Each param As SqlParameter In sqlParameters
                    cmd.Parameters.Add(param)
                Next
            End If
            cmd.CommandType = CommandType.Text
            cmd.CommandText = SQL

            Connection.Open()
            objResult = cmd.ExecuteScalar
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If cmd IsNot Nothing Then
                cmd.Connection.Close()
                cmd.Dispose()
            End If
            cmd = Nothing
        End Try
        Return objResult
    End Function
    'Returns DB value from the commands parameters as the Sql command must be specified previously.
    Public Sub ExecSQLCommandWithParameters(ByVal command As DbCommand)
        ' The caller supplies a command whose text, type and parameters are already set; only the
        ' connection is attached here. The caller then reads any output parameter values from the
        ' command, and the scalar result is discarded.
        Try
            Connection = Provider.CreateConnection
            Connection.ConnectionString = ConnectionString.ConnectionString
            command.Connection = Connection

            Connection.Open()
            command.ExecuteScalar()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Closes the field Connection, which at this point is the one created by this call.
            Connection.Close()
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Allocates the next ID (or a batch of IDs) for the given table.
    ''' </summary>
    ''' <param name="TableName"> The table name to create a new ID for.</param>
    Public Function GetTableMaxID(ByVal TableName As String, Optional ByVal BatchSize As Integer = 1) As Long
        ' Returns the value the cms_getnexttableid procedure puts in its newvalue output
        ' parameter; this code does not decide what that value means for the batch.
        Dim maxValue As Long = 0
        Try
            ' A zero or negative batch size is treated as a request for a single ID; for example,
            ' BatchSize 0 is sent as 1.
            If BatchSize <= 0 Then BatchSize = 1
            Using conn As DbConnection = Provider.CreateConnection
                conn.ConnectionString = ConnectionString.ConnectionString
                Using comm As DbCommand = Provider.CreateCommand
                    comm.Connection = conn
                    comm.CommandType = CommandType.StoredProcedure
                    comm.CommandText = "cms_getnexttableid"
                    ' Parameter names have no "@" prefix and the table name is capped at 30
                    ' characters in the parameter size.
                    comm.Parameters.Add(InParameter("tablename", TableName, DbType.String, 30))
                    comm.Parameters.Add(OutParameter("newvalue", 0, DbType.Int64, 8))
                    comm.Parameters.Add(InParameter("batchsize", BatchSize, DbType.Int32, 4))
                    conn.Open()
                    comm.ExecuteNonQuery()
                    ' The output parameter is read only after ExecuteNonQuery, once the procedure
                    ' has filled it. Both Using blocks dispose the command and connection on
                    ' success and failure alike.
                    maxValue = Convert.ToInt64(comm.Parameters("newvalue").Value)
                End Using
            End Using
        Catch ex As Exception
            ' The exception is logged and then rethrown with Throw, which keeps the original stack
            ' trace.
            EkException.LogException(ex)
            Throw
        End Try

        Return maxValue
    End Function
#Region "Helper functions"
    ''' <summary> Creates a DbParameter object. </summary>
	Protected Function CreateParameter(ByVal name As String, ByVal value As Object, ByVal type As DbType, ByVal size As Integer, ByVal direction As ParameterDirection) As DbParameter
        ' Each helper also stores its result in the Parameter field, so that field holds the last
        ' parameter created. Unlike InParameter, this one always assigns Size.
        Parameter = Provider.CreateParameter()
        With Parameter
            .Direction = direction
            .DbType = type
            .ParameterName = name
            .Value = value
            .Size = size
            .IsNullable = True
        End With
        Return Parameter
    End Function
    ''' <summary> Creates a DbParameter object for input. </summary>
	Protected Function InParameter(ByVal name As String, ByVal value As Object, ByVal type As DbType, Optional ByVal size As Integer = 0) As DbParameter
        ' Size is applied only when it is positive. A size of 0 leaves the provider's default,
        ' which for variable-length types is taken from the value.
        Parameter = Provider.CreateParameter()
        With Parameter
            .Direction = ParameterDirection.Input
            .DbType = type
            .ParameterName = name
            .Value = value
            .IsNullable = True
        End With
        ' Set the .Size attribute later, since this can be a bit tricky.
        ' c.f. http://msdn.microsoft.com/en-us/library/system.data.sqlclient.sqlparameter.size.aspx 
        ' for examples
        If (size > 0) Then
            Parameter.Size = size
        End If
        Return Parameter
    End Function
    ''' <summary> Creates a DbParameter object for output. </summary>
	Protected Function OutParameter(ByVal name As String, ByVal value As Object, ByVal type As DbType, ByVal size As Integer) As DbParameter
        ' Always sets Direction to Output; the size must be large enough for the value the
        ' database returns.
        Parameter = Provider.CreateParameter()
        With Parameter
            .Direction = ParameterDirection.Output
            .DbType = type
            .ParameterName = name
            .Value = value
            .Size = size
            .IsNullable = True
        End With
        Return Parameter
    End Function

    ''' <summary> Creates a DbParameter object for input/output. </summary>
    Protected Function InOutParameter(ByVal name As String, ByVal value As Object, ByVal type As DbType, ByVal size As Integer) As DbParameter
        ' The value is sent to the database and may be replaced by it, which is how
        ' allocateIDChunk passes in currentID and gets back @minValue.
        Parameter = Provider.CreateParameter()
        With Parameter
            .Direction = ParameterDirection.InputOutput
            .DbType = type
            .ParameterName = name
            .Value = value
            .Size = size
            .IsNullable = True
        End With
        Return Parameter
    End Function

#End Region

#Region "private"

    ''' <summary>
    ''' Works only when Provider is the System.Data.OracleClient factory; any other provider makes
    ''' the CType cast throw InvalidCastException.
    ''' </summary>
    Protected Function CreateCursorOutParameter(ByVal name As String) As DbParameter
        Dim p As OracleClient.OracleParameter
        p = CType(Provider.CreateParameter, OracleClient.OracleParameter)
        p.Direction = ParameterDirection.Output
        p.OracleType = OracleClient.OracleType.Cursor
        p.ParameterName = name
        Return p
    End Function

    ''' <summary>
    ''' Builds an Oracle NClob input parameter; it has the same Oracle-only precondition as
    ''' CreateCursorOutParameter.
    ''' </summary>
    Protected Function CreateNClobInParameter(ByVal name As String, ByVal value As String) As DbParameter
        Dim p As OracleClient.OracleParameter
        p = CType(Provider.CreateParameter, OracleClient.OracleParameter)
        p.Direction = ParameterDirection.Input
        p.OracleType = OracleClient.OracleType.NClob
        p.ParameterName = name
        p.Value = value
        Return p
    End Function

    ''' <summary>
    ''' Oracle-only. For each Hashtable entry (column name to text), it locks the row with SELECT
    ''' ... FOR UPDATE in its own transaction, writes the text into the column's LOB and commits.
    ''' The table name, column and condition are pasted into the SQL as given, so condition must
    ''' hold the whole WHERE clause.
    ''' </summary>
    Protected Sub UpdateClobFields(ByVal tablename As String, ByVal condition As String, ByVal param As Hashtable, ByVal sqlParameters As List(Of SqlParameter))
        Dim tempstring As String = ""
        Dim tempfield As String = ""
        Dim cmd As DbCommand = Nothing
        Try
            ' The connection is opened before the loop because BeginTransaction below needs an
            ' open connection.
            Connection = Provider.CreateConnection
            Connection.ConnectionString = ConnectionString.ConnectionString
            cmd = Provider.CreateCommand
            Connection.Open()
            cmd.Connection = Connection
            If (Not sqlParameters Is Nothing) Then
                For Each sqlParam As SqlParameter In sqlParameters
                    cmd.Parameters.Add(sqlParam)
                Next
            End If
            cmd.CommandType = CommandType.Text
            ' Assume there's only 1 row. Loop through each hash entries.
            For Each p As DictionaryEntry In param
                tempfield = Convert.ToString(p.Key)
                tempstring = Convert.ToString(p.Value)
                ' For example, key "BODY", table "T" and condition "WHERE ID=5" give "SELECT BODY
                ' FROM T WHERE ID=5 FOR UPDATE".
                cmd.CommandText = "SELECT " & tempfield & " FROM " & tablename & " " & condition & " FOR UPDATE"
                ' CreateTempLob adds an output parameter named LOC on each pass; removing it keeps
                ' the next SELECT from carrying a parameter it does not use.
                If cmd.Parameters.Contains("LOC") Then cmd.Parameters.RemoveAt("LOC")
                ' Each column gets a new transaction, and it is committed at the end of the same
                ' pass.
                cmd.Transaction = cmd.Connection.BeginTransaction
                Dim dr As OracleClient.OracleDataReader = CType(cmd.ExecuteReader, OracleClient.OracleDataReader)
                If dr.HasRows Then
                    dr.Read()
                    ' Only the first row is used, and a condition that matches no row leaves the
                    ' column untouched.
                    Dim lob As OracleClient.OracleLob = dr.GetOracleLob(0)
                    ' The text is encoded as UTF-16, two bytes per character, so "abc" becomes 6
                    ' bytes.
                    Dim buffer As Byte() = ConvertStringToByteArray(tempstring)
                    ' Shrinks a longer existing LOB first so no old bytes remain after the new
                    ' data; for example, a 10-byte LOB receiving 6 bytes is cut to 6 before the
                    ' write.
                    If lob.Length > buffer.Length Then
                        lob.SetLength(buffer.Length)
                    End If
                    lob.Write(buffer, 0, buffer.Length)
                    lob.Position = 0
                    ' This replaces cmd.CommandText, which is why the SELECT text is rebuilt at
                    ' the start of each pass.
                    Dim tmplob As OracleClient.OracleLob = CreateTempLob(cmd, lob.LobType)
                    lob.CopyTo(tmplob)
                    tmplob.Dispose()
                End If
                dr.Close()
                cmd.Transaction.Commit()
            Next p
            cmd.Dispose()
            Connection.Close()
            Connection.Dispose()
        Catch ex As System.Exception
            ' Rolls back the transaction of the current column only; columns committed on earlier
            ' passes stay written.
            If ((Not cmd Is Nothing) AndAlso (Not cmd.Transaction Is Nothing)) Then
                cmd.Transaction.Rollback()
                cmd.Dispose()
            End If
            If (Connection.State = ConnectionState.Open) Then
                Connection.Close()
                Connection.Dispose()
            End If
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps only the comma-separated items that parse as Long. For example, "12, 7,abc,,-3" gives
    ''' "12,7,-3", since surrounding spaces are allowed but empty and non-numeric items are dropped.
    ''' An empty input returns an empty string, and Nothing throws at Split.
    ''' </summary>
    Protected Function GetValididatedLongIntList(ByVal longStringList As String) As String
        'This function helps reduce the risk of SQL injection attacks when you have a 
        'parameter that is only supposed to contain a list of integers (longs).
        'It is of course no substitute for passing the data into a SQL parameter.
        'Usage: In place of creating a parameter and sending in the string, you call GetValididatedLongIntList and pass in the suspect string.


        Dim longParsed As New System.Text.StringBuilder()
        Dim longVal As Long = 0
        For Each val As String In longStringList.Split(","c)
            If (Long.TryParse(val, longVal)) Then
                If (longParsed.Length > 0) Then
                    longParsed.Append(",")
                End If
                longParsed.Append(longVal)
            End If
        Next
        Return longParsed.ToString()

    End Function

#End Region

#Region "IDAllocationChunk"
    Public Function allocateIDChunk(ByVal siteName As String, ByVal machineIdentifier As String, ByVal tableName As String, ByVal currentID As Integer, ByRef newMinID As Integer, ByRef newMaxID As Integer) As Boolean
        Dim conn As DbConnection = Nothing
        newMinID = 0
        newMaxID = 0
        Dim cmd As DbCommand
        Dim chunkSize As Integer
        ' The chunk size comes from the request information, or 10000 when there is none.
        If Not (m_objRI Is Nothing) Then
            chunkSize = m_objRI.AllocationBlockSize
        Else
            chunkSize = 10000
        End If
        ' Small sizes are raised to a floor of 1000; for example, a configured 500 is sent as
        ' 1000.
        If (chunkSize < 1000) Then chunkSize = 1000
        Dim results As Boolean = True

        Try
            conn = Provider.CreateConnection
            cmd = Provider.CreateCommand
            conn.ConnectionString = ConnectionString.ConnectionString
            cmd.Connection = conn
            conn.Open()

            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "AllocateIDChunk"
            cmd.Parameters.Add(CreateParameter("@machineName", machineIdentifier, DbType.String, 100, ParameterDirection.Input))
            cmd.Parameters.Add(CreateParameter("@siteName", siteName, DbType.String, 100, ParameterDirection.Input))
            cmd.Parameters.Add(CreateParameter("@tableName", tableName, DbType.String, 200, ParameterDirection.Input))
            cmd.Parameters.Add(CreateParameter("@chunkSize", chunkSize, DbType.Int32, 4, ParameterDirection.Input))
            ' @minValue is input-output: it carries currentID in and comes back as the start of
            ' the allocated range.
            cmd.Parameters.Add(CreateParameter("@minValue", currentID, DbType.Int32, 4, ParameterDirection.InputOutput))
            cmd.Parameters.Add(CreateParameter("@maxValue", 0, DbType.Int32, 4, ParameterDirection.Output))
            cmd.ExecuteNonQuery()

            newMinID = Convert.ToInt32(cmd.Parameters("@minValue").Value)
            newMaxID = Convert.ToInt32(cmd.Parameters("@maxValue").Value)
        Catch ex As Exception
            results = False
            EkException.LogException(ex)
            Throw
        Finally
            ' Closes the connection only if it was opened, whether the procedure succeeded or
            ' threw.
            If (Not conn Is Nothing And conn.State = ConnectionState.Open) Then
                conn.Close()
            End If
        End Try

        Return results
    End Function
#End Region

#Region "private functions"


	''' <summary>
	''' UnicodeEncoding.GetBytes gives UTF-16 little-endian bytes with no byte-order mark.
	''' </summary>
	Private Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
		Return (New System.Text.UnicodeEncoding).GetBytes(stringToConvert)
	End Function

	''' <summary>
	''' Uses the command's open connection and current transaction, and changes its CommandText and
	''' parameters as a side effect.
	''' </summary>
	Private Function CreateTempLob(ByVal cmd As DbCommand, ByVal lobtype As OracleClient.OracleType) As OracleClient.OracleLob
		' The anonymous PL/SQL block creates a temporary NClob and returns its locator through the
		' :LOC bind variable.
		cmd.CommandText = "DECLARE A NClob; BEGIN DBMS_LOB.CREATETEMPORARY(A, FALSE); :LOC := A; END;"
		' lobtype sets only the type of the bound parameter; the declared variable in the block is
		' NClob in every case.
		Dim locParam As New OracleClient.OracleParameter("LOC", lobtype)
		cmd.Parameters.Add(locParam)
		locParam.Direction = ParameterDirection.Output
		cmd.ExecuteNonQuery()
		' The parameter value is read only after execution, once Oracle has bound the locator.
		Return CType(locParam.Value, OracleClient.OracleLob)
	End Function

	''' <summary>
	''' Rejects empty and whitespace-only SQL with a general exception, and a Nothing string throws
	''' at Trim.
	''' </summary>
	Private Sub ValidateSQL(ByRef SQL As String)
		If (SQL.Trim.Length = 0) Then
			Throw New Exception("A valid Sql String must be provided.")
		End If
	End Sub

#End Region

#Region "GetSiteID"
    ''' <summary>
    ''' Shared by all instances and threads, keyed by the string from GetHost, and created lazily
    ''' under padlock.
    ''' </summary>
    Private Shared SiteIds As Dictionary(Of String, Long)

    ''' <summary>
    ''' Every read and write of SiteIds happens inside a lock on this object.
    ''' </summary>
    Private Shared ReadOnly padlock As New Object
    ''' <summary>
    ''' m_objRI must be set, since both the host and the connection string come from it. Once a
    ''' host's ID is cached, later calls skip the database.
    ''' </summary>
    Public Function GetSiteId() As Long
        Dim siteId As Long = 0
        ' The host is computed outside the lock because it depends only on this instance's request
        ' information.
        Dim host As String = GetHost(m_objRI.HostUrl, m_objRI.SitePath)

        ' The database query below runs while the lock is held, so other threads wait on it even
        ' for hosts that are already cached.
        SyncLock padlock
        If SiteIds Is Nothing Then
            SiteIds = New Dictionary(Of String, Long)
        End If

        ' Checked inside the lock so two requests missing the same host run the lookup only
        ' once.
        If Not SiteIds.ContainsKey(host) Then
            ' Uses SqlClient directly instead of the factory, so this lookup needs a SQL Server
            ' connection string.
            Using conn As SqlConnection = New SqlConnection(m_objRI.ConnectionString)
                Using command As SqlCommand = conn.CreateCommand()
                    command.CommandText = "Select dbo.cms_GetSiteId(@Host)"
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@Host", SqlDbType.NVarChar).Value = host
                    conn.Open()
                    ' Whatever ExecSQL returns for the host is cached, so a later change in the
                    ' database is not seen by this process. If the query throws, nothing is added
                    ' and the next call tries again.
                    SiteIds.Add(host, EkFunctions.ReadDbLong(command.ExecuteScalar()))
                End Using
            End Using
        End If

        ' After the block above the key is present unless the lookup threw, in which case the
        ' method never gets here.
        If SiteIds.ContainsKey(host) Then
            siteId = SiteIds(host)
        End If
        End SyncLock

        Return siteId
    End Function

    ''' <summary>
    ''' Joins the host URL and site path into the cache key. For example, "host1" with "/cms/" gives
    ''' "host1/cms", while a path of "/" or Nothing gives "host1" unchanged.
    ''' </summary>
    Protected Shared Function GetHost(hostUrl As String, sitePath As String) As String
        Dim host As String = String.Empty

        If sitePath Is Nothing Then
            sitePath = String.Empty
        End If

        Dim hostName As String = hostUrl

        ' Only the exact root path "/" is skipped. An empty path yields hostUrl plus an empty
        ' string, which is the same result.
        If (sitePath = "/") Then
            host = hostUrl
        Else
            host = hostName + sitePath.TrimEnd("/"c)
        End If


        Return host
    End Function
#End Region


    ''' <summary>
    ''' Contains the value of the SqlCommandTimeoutSeconds setting in the config file. Defaults to 90 seconds.
    ''' </summary>
    Public ReadOnly Property CommandTimeout() As Integer
        Get
            ' The setting is read once and kept, with 0 meaning not yet read. A setting that
            ' parses to 0 is therefore read again on every access.
            If m_commandTimeout = 0 Then
                ' A missing or non-numeric setting makes TryParse fail, which leads to the
                ' 90-second default. Negative numbers parse and are kept as they are.
                If Not Int32.TryParse(ConfigurationManager.AppSettings("SqlCommandTimeoutSeconds"), m_commandTimeout) Then
                    m_commandTimeout = 90
                End If
            End If
            Return m_commandTimeout
        End Get            
    End Property
    
    ''' <summary>
    ''' Creates a DbCommand and initializes default settings.
    ''' </summary>
    ''' <param name="connection">The DbConnection for the command to use</param>
    ''' <returns>DbCommand object</returns>
    Protected Function GetInitializedDBCommand(connection As DbConnection) As DbCommand
        ' Replaces the Command field and applies the configured timeout. CommandType stays at its
        ' default, Text.
        Command = Provider.CreateCommand
        Command.Connection = connection
        Command.CommandTimeout = CommandTimeout
        Command.Parameters.Clear()
        Return Command
    End Function

    ''' <summary>
    ''' Creates a DbCommand, sets it to run a specified procedure, and initializes default settings.
    ''' </summary>
    ''' <param name="connection">The DbConnection for the command to use</param>
    ''' <returns>DbCommand object</returns>
    Protected Function GetInitializedDBCommand(connection As DbConnection, proc As String) As DbCommand
        ' Same as the single-argument overload, except it also sets the command to run the given
        ' stored procedure by name.
        Command = Provider.CreateCommand
        Command.Connection = connection
        Command.CommandType = CommandType.StoredProcedure
        Command.CommandText = proc
        Command.CommandTimeout = CommandTimeout
        Command.Parameters.Clear()
        Return Command
    End Function

    ''' <summary>
    ''' Initializes a DbConnection, falling back to the connection string in the app's .config file if none is set.
    ''' </summary>
    ''' <returns>DbConnection object</returns>
    Protected Function GetInitializedDBConnection() As DbConnection
        ' The connection is returned unopened; the caller opens and disposes it.
        Dim connection As DbConnection = Provider.CreateConnection
        Dim connString As String = ConnectionString.ConnectionString
        ' Falls back to the "Jallavik.DbConnection" entry in <connectionStrings>. If that entry is
        ' missing as well, reading it throws.
        If String.IsNullOrEmpty(connString) Then 'Use connection string from <connectionStrings> in App.config if possible. This is a fix for a Shared Hosting problem.
            connString = Convert.ToString(ConfigurationManager.ConnectionStrings("Jallavik.DbConnection").ConnectionString)
        End If
        ' The settings-based string is used when it is not empty; otherwise the fallback read
        ' above applies.
        connection.ConnectionString = connString
        Return connection
    End Function

End Class
End Namespace
