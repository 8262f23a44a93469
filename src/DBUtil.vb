' Wraps ADO.NET access to several databases behind helper functions that read connection strings
' from appSettings, run statements and stored procedures, fill DataSets, DataTables and DataViews,
' and write DataTable changes back through command-builder-generated commands. Most SqlClient
' helpers open their own connection from getDSN, wrap writes in a local transaction, and close the
' connection in Finally. Overloads that take a transaction or an open connection borrow the
' caller's connection and leave commit, rollback and closing to the caller. Most failures come
' back as False or an error-message string rather than an exception, so callers must check the
' return value.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Configuration

Public Class DBUtil
    ''' <summary>
    ''' Describes one stored-procedure parameter for ExecuteSP, usually built with AddParameter; an
    ''' entry whose ParamName is empty ends the parameter list at that point.
    ''' </summary>
    Public Structure StructParametes
        Public ParamName As String
        Public ParamType As SqlDbType
        Public ParamSize As Integer
        ''' <summary>
        ''' Passed as the fourth argument of the SqlParameter constructor in ExecuteSP, so it lands
        ''' in that constructor's string slot rather than in the Direction property.
        ''' </summary>
        Public ParamDir As String
        ''' <summary>
        ''' Nothing leaves the SqlParameter's Value unset (see ExecuteSP).
        ''' </summary>
        Public ParamValue As Object
    End Structure

    ''' <summary>
    ''' Members start at 1, so a variable of this type left at its default value 0 matches none of
    ''' them.
    ''' </summary>
    Public Enum PermissionType
        NoAuthority = 1
        Read = 2
        ReadWrite = 3
    End Enum


    ''' <summary>
    ''' Returns its argument unchanged.
    ''' </summary>
    Public Function mik(ByVal a As String) As String
        Return a
    End Function

    ''' <summary>
    ''' Each appSettings getter below returns Nothing when its key is missing from configuration,
    ''' because AppSettings.Item does so for absent keys.
    ''' </summary>
    Public Function getTemplateDirectory() As String
        Return ConfigurationSettings.AppSettings.Item("WordTemplatesDirectory")
    End Function
    Public Function getSaveFaxsDirectory() As String
        Return ConfigurationSettings.AppSettings.Item("SaveFaxsDirectory")
    End Function
    ''' <summary>
    ''' The argument is an appSettings key name, not a connection string: getDSN("X") returns the
    ''' value stored under key X. An empty argument selects the "ConnectionString" key, and so does
    ''' Nothing, since VB treats Nothing = "" as True for strings.
    ''' </summary>
    Public Function getDSN(Optional ByVal asConnStr As String = "") As String
        If asConnStr = "" Then
            Return ConfigurationSettings.AppSettings.Item("ConnectionString")
        Else
            Return ConfigurationSettings.AppSettings.Item(asConnStr)
        End If
    End Function

    Public Function getSybaseDSN() As String
        Return ConfigurationSettings.AppSettings.Item("SybaseConnectionString")
    End Function

    Public Function getExportDRPDSN() As String
        Return ConfigurationSettings.AppSettings.Item("ConnectionStringExportDRP")
    End Function

    Public Function getExportDSN() As String
        Return ConfigurationSettings.AppSettings.Item("ConnectionStringExport")
    End Function

    Public Function getImportDRPDSN() As String
        Return ConfigurationSettings.AppSettings.Item("ConnectionStringImportDRP")
    End Function

    Public Function getAccessDSN() As String
        Return ConfigurationSettings.AppSettings.Item("FaxAccessConnectionString")
    End Function

    Public Function getOracleDSN() As String
        Return ConfigurationSettings.AppSettings.Item("ExporterConnectionString")
    End Function

    Public Function getCacheDSN() As String
        Return ConfigurationSettings.AppSettings.Item("CacheConnectionString")
    End Function

    Public Function getDocScanDSN() As String
        Return ConfigurationSettings.AppSettings.Item("DocScanConnectionString")
    End Function

    Public Function getExporterDocScanDSN() As String
        Return ConfigurationSettings.AppSettings.Item("ExporterDocumentsConnectionString")
    End Function

    Public Function getFCInfoDSN() As String
        Return ConfigurationSettings.AppSettings.Item("FCInfoConnection")
    End Function

#Region "EXPRTR Connection"

    Public Function getEXPRTRDSN() As String
        Return ConfigurationSettings.AppSettings.Item("EXPRTRConnectionString")
    End Function

#End Region

    Public Function getFedexDSN() As String
        Return ConfigurationSettings.AppSettings.Item("FedexNTSql")
    End Function

    ''' <summary>
    ''' Only copies the five values into a new structure; it does not touch the database. The result
    ''' is meant for the array passed to ExecuteSP.
    ''' </summary>
    Public Function AddParameter(ByVal ParamName As String, ByVal ParamType As SqlDbType, ByVal ParamSize As Integer, ByVal ParamDir As String, ByVal ParamValue As Object) As StructParametes

        Dim objParam As StructParametes

        objParam.ParamName = ParamName
        objParam.ParamType = ParamType
        objParam.ParamSize = ParamSize
        objParam.ParamDir = ParamDir
        objParam.ParamValue = ParamValue

        Return objParam

    End Function

#Region "CACHE"

    ''' <summary>
    ''' Runs the query on the caller's ODBC connection, enlisted in ODBCtrn when one is given, and
    ''' returns the first column of the first row as a String. No rows gives Nothing. Any exception
    ''' gives "", including a database NULL, because converting DBNull to String throws. The
    ''' connection is neither opened nor closed here.
    ''' </summary>
    Public Function GetScalarCache(ByVal cnConnection As System.Data.Odbc.OdbcConnection, _
                                    ByVal strSql As String, _
                                    Optional ByVal ODBCtrn As System.Data.Odbc.OdbcTransaction = Nothing) As String

        Dim objCommand As System.Data.Odbc.OdbcCommand
        Dim sScalarValue As String

        If Not IsNothing(ODBCtrn) Then
            objCommand = New System.Data.Odbc.OdbcCommand(strSql, cnConnection, ODBCtrn)
        Else
            objCommand = New System.Data.Odbc.OdbcCommand(strSql, cnConnection)
        End If

        Try
            sScalarValue = objCommand.ExecuteScalar
            GetScalarCache = sScalarValue
        Catch ex As Exception
            GetScalarCache = ""
        Finally
            objCommand.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as GetScalarCache for statements with no result: True when ExecuteNonQuery
    ''' succeeds, False on any exception. Nothing is committed here, so a passed transaction stays
    ''' open for the caller.
    ''' </summary>
    Public Function ExecuteCacheSQL(ByVal cnConnection As System.Data.Odbc.OdbcConnection, _
                                    ByVal strSql As String, _
                                    Optional ByVal ODBCtrn As System.Data.Odbc.OdbcTransaction = Nothing) As Boolean

        Dim objCommand As System.Data.Odbc.OdbcCommand

        If Not IsNothing(ODBCtrn) Then
            objCommand = New System.Data.Odbc.OdbcCommand(strSql, cnConnection, ODBCtrn)
        Else
            objCommand = New System.Data.Odbc.OdbcCommand(strSql, cnConnection)
        End If

        Try
            objCommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        Finally
            objCommand.Dispose()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Runs on the connection that owns SqlTrans. Commit, rollback and closing stay with the
    ''' caller, so a False result leaves the transaction open for the caller to roll back. A Nothing
    ''' transaction returns False without running anything.
    ''' </summary>
    Public Function ExecuteSQL(ByVal strSql As String, ByVal SqlTrans As SqlTransaction) As Boolean
        If SqlTrans Is Nothing Then Return False

        Dim objCommand As SqlCommand
        Dim SqlConn As SqlConnection

        SqlConn = SqlTrans.Connection
        objCommand = New SqlCommand(strSql, SqlConn)
        ' SqlClient rejects a command on a connection with a pending local transaction unless the
        ' command is enlisted in that transaction.
        objCommand.Transaction = SqlTrans

        Try
            objCommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike getDSN's argument, ConnectionString here is a full connection string; empty falls
    ''' back to the default key. ConnTimeout -1 keeps the command's default timeout. With WithTrans
    ''' False, SqlTrans stays Nothing, so the statement autocommits and there is nothing to roll
    ''' back.
    ''' </summary>
    Public Function ExecuteSQL(ByVal strSql As String, Optional ByVal ConnectionString As String = "", Optional ByVal ConnTimeout As Integer = -1, Optional ByVal WithTrans As Boolean = True) As Boolean

        Dim objCommand As SqlCommand
        Dim SqlConn As SqlConnection
        Dim SqlTrans As SqlTransaction = Nothing

        Dim DSN As String

        If ConnectionString <> "" Then DSN = ConnectionString Else DSN = getDSN()
        SqlConn = New SqlConnection(DSN)
        ' The connection is opened outside the Try, so a connection failure is thrown to the
        ' caller instead of returning False.
        SqlConn.Open()

        If WithTrans = True Then
            SqlTrans = SqlConn.BeginTransaction()
        End If

        objCommand = New SqlCommand(strSql, SqlConn)

        If ConnTimeout <> -1 Then
            objCommand.CommandTimeout = ConnTimeout
        End If

        objCommand.Transaction = SqlTrans

        Try
            objCommand.ExecuteNonQuery()
            If WithTrans = True Then
                SqlTrans.Commit()
            End If
            Return True
        Catch ex As Exception
            ' The rollback undoes everything strSql did, so a multi-statement batch is
            ' all-or-nothing when WithTrans is True.
            If WithTrans = True Then
                SqlTrans.Rollback()
            End If
            Return False
        Finally
            ' Finally also runs after both Return statements, so the connection is closed on
            ' success and on failure.
            SqlConn.Close()
        End Try

    End Function


    ''' <summary>
    ''' ODBC counterpart of ExecuteSQL using the getSybaseDSN connection string. It always opens its
    ''' own transaction, commits on success and rolls back on failure.
    ''' </summary>
    Public Function ExecuteSysbaseSQL(ByVal strSql As String) As Boolean

        Dim SqlConn As New System.Data.Odbc.OdbcConnection(getSybaseDSN)
        SqlConn.Open()
        Dim SqlTrans As System.Data.Odbc.OdbcTransaction = SqlConn.BeginTransaction()
        Dim objCommand As New System.Data.Odbc.OdbcCommand(strSql, SqlConn)
        objCommand.Transaction = SqlTrans
        Try
            objCommand.ExecuteNonQuery()
            SqlTrans.Commit()
            ExecuteSysbaseSQL = True
        Catch ex As Exception
            SqlTrans.Rollback()
            ExecuteSysbaseSQL = False
        Finally
            SqlConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Borrows the transaction's connection and ends neither the transaction nor the connection. A
    ''' Nothing transaction throws NullReferenceException before the Try, rather than returning
    ''' False.
    ''' </summary>
    Public Function ExecuteSysbaseSQL(ByVal strSql As String, ByVal SqlTrans As System.Data.Odbc.OdbcTransaction) As Boolean
        Dim SqlConn As System.Data.Odbc.OdbcConnection
        SqlConn = SqlTrans.Connection()
        Dim objCommand As New System.Data.Odbc.OdbcCommand(strSql, SqlConn)
        objCommand.Transaction = SqlTrans
        Try
            objCommand.ExecuteNonQuery()
            ExecuteSysbaseSQL = True
        Catch ex As Exception
            ExecuteSysbaseSQL = False
        Finally
        End Try
    End Function


    ''' <summary>
    ''' Runs on the caller's connection with no transaction and returns "" on success or the
    ''' exception message on failure, so callers test for an empty string.
    ''' </summary>
    Public Function ExecuteOracleSQL(ByVal strSql As String, ByVal SqlConn As System.Data.Odbc.OdbcConnection) As String

        Dim objCommand As New System.Data.Odbc.OdbcCommand(strSql, SqlConn)
        Try
            objCommand.ExecuteNonQuery()
            ExecuteOracleSQL = ""
        Catch ex As Exception
            ExecuteOracleSQL = ex.Message
        Finally
            objCommand.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' OleDb counterpart of ExecuteOracleSQL, with the same "" or error-message result.
    ''' </summary>
    Public Function ExecuteEXPRTRSQL(ByVal strSql As String, ByVal SqlConn As OleDb.OleDbConnection) As String

        Dim objCommand As New OleDb.OleDbCommand(strSql, SqlConn)
        Try
            objCommand.ExecuteNonQuery()
            ExecuteEXPRTRSQL = ""
        Catch ex As Exception
            ExecuteEXPRTRSQL = ex.Message
        Finally
            objCommand.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Opens a connection from the default key and runs SP_Name as a stored procedure. The first
    ''' column of the first row it returns goes into objReturnScalar. The result is True on success,
    ''' False on any execution error.
    ''' </summary>
    Public Function ExecuteSP(ByVal SP_Name As String, ByVal vParameters() As StructParametes, ByRef objReturnScalar As Object) As Boolean

        Dim objCommand As SqlCommand
        Dim SqlConn As SqlConnection = New SqlConnection(getDSN(""))
        Dim a As Integer

        objCommand = New SqlCommand(SP_Name, SqlConn)
        ' Open and parameter setup sit outside the Try, so connection failures and duplicate
        ' parameter names are thrown to the caller.
        SqlConn.Open()
        objCommand.CommandType = CommandType.StoredProcedure

        For a = 0 To vParameters.Length - 1

            ' Parameters are read only up to the first empty name. For an array of five whose
            ' third entry has an empty name, only the first two are sent, even if later entries
            ' are named.
            If vParameters(a).ParamName = "" Then Exit For
            ' With four arguments this picks the SqlParameter(name, type, size, sourceColumn)
            ' overload, so every parameter keeps the default Input direction.
            objCommand.Parameters.Add(New SqlParameter(vParameters(a).ParamName, vParameters(a).ParamType, vParameters(a).ParamSize, vParameters(a).ParamDir))
            ' A parameter whose Value is never set is not sent, so the procedure's default is
            ' used; pass DBNull.Value to send NULL.
            If Not vParameters(a).ParamValue Is Nothing Then
                objCommand.Parameters(vParameters(a).ParamName).Value = vParameters(a).ParamValue
            End If
        Next

        Try
            objReturnScalar = objCommand.ExecuteScalar
            ExecuteSP = True
        Catch ex As Exception
            ExecuteSP = False
        Finally
            SqlConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' strSql and strName are parallel arrays: each non-empty strSql(i) fills the table named
    ''' strName(i), so strName needs at least as many entries as strSql. For strSql = {qA, "", qB}
    ''' and strName = {"A", "X", "B"}, the result holds tables A and B only. Exceptions propagate
    ''' after the connection is closed.
    ''' </summary>
    Public Function OpenDataSet(ByVal strSql() As String, ByVal strName() As String, Optional ByVal iTimeout As Integer = -1) As DataSet

        Dim Da As SqlDataAdapter = Nothing
        Dim objDs As DataSet = New DataSet
        Dim SqlConn As SqlConnection = New SqlConnection(getDSN(""))
        Dim i As Integer

        SqlConn.Open()

        Try
            For i = 0 To strSql.Length - 1
                If strSql(i) <> "" Then
                    Da = New SqlDataAdapter(strSql(i), SqlConn)
                    If iTimeout <> -1 Then
                        Da.SelectCommand.CommandTimeout = iTimeout
                    End If
                    ' Filling a name that already exists appends rows to that table (merged by
                    ' primary key if it has one), so repeating a name combines results.
                    Da.Fill(objDs, strName(i))
                End If
            Next

            OpenDataSet = objDs
        Finally
            SqlConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' asConnStr is an appSettings key resolved by getDSN. The timeout comes from the QueryTimeOut
    ''' setting, converted implicitly from string; a missing key converts to 0, which means no time
    ''' limit. With aAcceptChangesDuringFill False, the filled rows stay in the Added state, so
    ''' passing them to a Save method inserts them.
    ''' </summary>
    Public Function OpenDataSet(ByVal strSql() As String, ByVal strName() As String, ByVal asConnStr As String, Optional ByVal aAcceptChangesDuringFill As Boolean = True) As DataSet

        Dim Da As SqlDataAdapter = Nothing
        Dim objDs As DataSet = New DataSet
        Dim SqlConn As SqlConnection = New SqlConnection(getDSN(asConnStr))
        Dim i As Integer

        SqlConn.Open()

        Try
            For i = 0 To strSql.Length - 1
                If strSql(i) <> "" Then
                    Da = New SqlDataAdapter(strSql(i), SqlConn)
                    Da.AcceptChangesDuringFill = aAcceptChangesDuringFill
                    Da.SelectCommand.CommandTimeout = ConfigurationSettings.AppSettings("QueryTimeOut")
                    Da.Fill(objDs, strName(i))
                End If
            Next

            OpenDataSet = objDs
        Finally
            SqlConn.Close()
        End Try

        objDs.Dispose()
        SqlConn.Dispose()
        If Not Da Is Nothing Then Da.Dispose()

    End Function

    ''' <summary>
    ''' Every fill runs on trans.Connection, enlisted in trans, and the connection is left open for
    ''' the caller. The default timeout is 5000 seconds. trans is ByRef but never reassigned.
    ''' Non-SQL exceptions also propagate, because only SqlException is caught.
    ''' </summary>
    Public Function OpenDataSet(ByVal strSql() As String, ByVal strName() As String, ByRef trans As SqlTransaction, Optional ByVal iCommandTimeout As Integer = 5000) As DataSet

        Dim Da As SqlDataAdapter = Nothing
        Dim objDs As DataSet = New DataSet
        Dim SqlConn As SqlConnection
        Dim i As Integer

        Try
            SqlConn = trans.Connection

            For i = 0 To strSql.Length - 1
                If strSql(i) <> "" Then
                    Da = New SqlDataAdapter(strSql(i), SqlConn)
                    Da.SelectCommand.Transaction = trans
                    Da.AcceptChangesDuringFill = True
                    Da.SelectCommand.CommandTimeout = iCommandTimeout
                    Da.Fill(objDs, strName(i))
                End If
            Next
            OpenDataSet = objDs

            objDs.Dispose()

        Catch ex As SqlException
            Throw ex
        Finally
            If Not Da Is Nothing Then Da.Dispose()
        End Try


    End Function


    ''' <summary>
    ''' ODBC counterpart of the first OpenDataSet, using the getSybaseDSN connection string, with
    ''' the same parallel-array rules and no timeout setting.
    ''' </summary>
    Public Function OpenSybaseDataSet(ByVal strSql() As String, ByVal strName() As String) As DataSet

        Dim objDs As DataSet = New DataSet
        Dim SqlConn As New System.Data.Odbc.OdbcConnection(getSybaseDSN)
        Dim I As Integer

        SqlConn.Open()

        Try
            For I = 0 To strSql.Length - 1
                If strSql(I) <> "" Then
                    Dim da As New System.Data.Odbc.OdbcDataAdapter(strSql(I), SqlConn)
                    da.Fill(objDs, strName(I))
                End If
            Next

            OpenSybaseDataSet = objDs
        Finally
            SqlConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' asDSN here is a full ODBC connection string, not a key name. Nothing or "" falls back to the
    ''' getOracleDSN setting. The parallel-array rules are the same as in OpenDataSet.
    ''' </summary>
    Public Function OpenOracleDataSet(ByVal strSql() As String, ByVal strName() As String, Optional ByVal asDSN As String = "") As DataSet

        Dim objDs As DataSet = New DataSet
        Dim SqlConn As System.Data.Odbc.OdbcConnection
        Dim I As Integer

        If Not IsNothing(asDSN) Then
            If Not IsDBNull(asDSN) Then
                If asDSN <> "" Then
                    SqlConn = New System.Data.Odbc.OdbcConnection(asDSN)
                Else
                    SqlConn = New System.Data.Odbc.OdbcConnection(getOracleDSN)
                End If
            Else
                SqlConn = New System.Data.Odbc.OdbcConnection(getOracleDSN)
            End If
        Else
            SqlConn = New System.Data.Odbc.OdbcConnection(getOracleDSN)
        End If

        SqlConn.Open()

        Try
            For I = 0 To strSql.Length - 1
                If strSql(I) <> "" Then
                    Dim da As System.Data.Odbc.OdbcDataAdapter
                    da = New System.Data.Odbc.OdbcDataAdapter(strSql(I), SqlConn)
                    da.Fill(objDs, strName(I))
                    da.Dispose()
                End If
            Next

            OpenOracleDataSet = objDs
            objDs.Dispose()
        Finally
            SqlConn.Close()
        End Try


    End Function

    ''' <summary>
    ''' ConnectionString is a full connection string; empty uses the default key. The QueryTimeOut
    ''' setting is applied only when OoverwriteDefTimeOut is True; otherwise the command keeps its
    ''' default timeout.
    ''' </summary>
    Public Function OpenDataTable(ByVal strSql As String, Optional ByVal OoverwriteDefTimeOut As Boolean = False, Optional ByVal ConnectionString As String = "") As DataTable

        Dim objDt As DataTable = New DataTable
        Dim SqlDa As SqlDataAdapter
        Dim SqlConn As SqlConnection

        'The connection string is provided by user
        If ConnectionString <> "" Then
            SqlConn = New SqlConnection(ConnectionString)
        Else
            SqlConn = New SqlConnection(getDSN(""))
        End If

        SqlConn.Open()
        Try
            SqlDa = New SqlDataAdapter(strSql, SqlConn)
            If OoverwriteDefTimeOut = True Then
                SqlDa.SelectCommand.CommandTimeout() = ConfigurationSettings.AppSettings("QueryTimeOut")
            End If
            SqlDa.Fill(objDt)

            OpenDataTable = objDt
            objDt.Dispose()
        Finally
            SqlConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Runs through SqlHelper on the caller's transaction and returns the first result table. Any
    ''' failure returns Nothing, and so does a statement that returns no result set, because
    ''' Tables(0) throws and the exception is caught.
    ''' </summary>
    Public Function OpenDataTable(ByVal trans As SqlTransaction, ByVal strSql As String) As DataTable
        Try
            Return SqlHelper.ExecuteDataset(trans, CommandType.Text, strSql).Tables(0)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens a transaction at the requested isolation level only to control how this read locks and
    ''' sees data. The transaction is never committed; closing the connection in Finally ends it.
    ''' </summary>
    Public Function OpenDataTable(ByVal strSql As String, ByVal IsolationLevel As IsolationLevel, Optional ByVal aAcceptChangesDuringFill As Boolean = True) As DataTable

        Dim SqlCommand As New SqlCommand
        Dim SqlDa As SqlDataAdapter
        Dim objDt As DataTable = New DataTable
        Dim SqlConn As SqlConnection = New SqlConnection(getDSN(""))

        SqlConn.Open()

        Try
            SqlCommand.CommandText = strSql

            SqlDa = New SqlDataAdapter(SqlCommand)
            With SqlDa
                .SelectCommand.Connection = SqlConn
                .SelectCommand.Transaction = SqlConn.BeginTransaction(IsolationLevel)
                ' The adapter was built from this same SqlCommand, so this assignment keeps the
                ' connection and transaction set just above.
                .SelectCommand = SqlCommand
                .AcceptChangesDuringFill = aAcceptChangesDuringFill
                .SelectCommand.CommandTimeout = ConfigurationSettings.AppSettings("QueryTimeOut")
                .Fill(objDt)
            End With

            OpenDataTable = objDt
            objDt.Dispose()
            SqlCommand.Dispose()
        Finally
            SqlConn.Close()
        End Try
        ' Skipped when Fill throws, because these calls sit after the Try block.
        SqlConn.Dispose()
        SqlDa.Dispose()

    End Function


    ''' <summary>
    ''' asConnStr is an appSettings key resolved by getDSN. The timeout and aAcceptChangesDuringFill
    ''' behave as in the matching OpenDataSet overload.
    ''' </summary>
    Public Function OpenDataTable(ByVal strSql As String, ByVal asConnStr As String, Optional ByVal aAcceptChangesDuringFill As Boolean = True) As DataTable

        Dim objDt As DataTable = New DataTable
        Dim SqlDa As SqlDataAdapter
        Dim SqlConn As SqlConnection = New SqlConnection(getDSN(asConnStr))

        SqlConn.Open()

        Try
            SqlDa = New SqlDataAdapter(strSql, SqlConn)
            SqlDa.AcceptChangesDuringFill = aAcceptChangesDuringFill
            SqlDa.SelectCommand.CommandTimeout = ConfigurationSettings.AppSettings("QueryTimeOut")
            SqlDa.Fill(objDt)

            OpenDataTable = objDt
            objDt.Dispose()
        Finally
            SqlConn.Close()
        End Try
        SqlConn.Dispose()
        SqlDa.Dispose()

    End Function

    ''' <summary>
    ''' Reads through the ODBC connection string under the FaxAccessConnectionString key and closes
    ''' the connection in Finally; exceptions reach the caller.
    ''' </summary>
    Public Function OpenAccessDataTable(ByVal strSql As String) As DataTable

        Dim objDt As DataTable = New DataTable
        Dim OdbcDa As System.Data.Odbc.OdbcDataAdapter
        Dim OdbcConn As System.Data.Odbc.OdbcConnection = New System.Data.Odbc.OdbcConnection(getAccessDSN())

        OdbcConn.Open()
        Try
            OdbcDa = New System.Data.Odbc.OdbcDataAdapter(strSql, OdbcConn)
            OdbcDa.Fill(objDt)

            OpenAccessDataTable = objDt
            objDt.Dispose()
        Finally
            OdbcConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Writes the pending changes in DT through commands generated from SelectCom. For example,
    ''' "SELECT Id, Name FROM T" with one modified row produces an UPDATE on T. Updates and deletes
    ''' can be generated only if the select returns a key column. The result is "" on success or the
    ''' error message, and a Nothing table returns a message without touching the database.
    ''' </summary>
    Public Function SaveAccessDT(ByVal DT As DataTable, ByVal SelectCom As String) As String

        If IsNothing(DT) Then
            SaveAccessDT = "Empty Data Table !"
            Exit Function
        End If

        Dim cmd As New System.Data.Odbc.OdbcCommand
        Dim AccessConn As New System.Data.Odbc.OdbcConnection(getAccessDSN())
        Dim OdbcDa As System.Data.Odbc.OdbcDataAdapter
        Dim Save As System.Data.Odbc.OdbcCommandBuilder

        AccessConn.Open()
        cmd.Connection = AccessConn
        Dim AccessTrans As System.Data.Odbc.OdbcTransaction = AccessConn.BeginTransaction()
        cmd.Transaction = AccessTrans
        SaveAccessDT = ""
        cmd.CommandText = SelectCom

        OdbcDa = New Odbc.OdbcDataAdapter(cmd)
        ' Save is never read, but constructing the builder attaches it to OdbcDa, which lets
        ' Update generate the INSERT, UPDATE and DELETE commands; removing this line makes Update
        ' fail for changed rows.
        Save = New System.Data.Odbc.OdbcCommandBuilder(OdbcDa)

        Try
            OdbcDa.Update(DT)
        Catch ex As Exception
            AccessTrans.Rollback()
            SaveAccessDT = ex.Message
        Finally
        End Try

        ' An empty result means Update did not throw, so only then is the transaction committed;
        ' the catch block has already rolled it back otherwise.
        If SaveAccessDT = "" Then AccessTrans.Commit()

        AccessConn.Close()

    End Function

    ''' <summary>
    ''' Fills one table through the getSybaseDSN connection string and closes the connection in
    ''' Finally; exceptions reach the caller.
    ''' </summary>
    Public Function OpenSybaseDataTable(ByVal strSql As String) As DataTable

        Dim objDt As DataTable = New DataTable
        Dim SqlConn As New System.Data.Odbc.OdbcConnection(getSybaseDSN())

        SqlConn.Open()
        Try
            Dim da As New System.Data.Odbc.OdbcDataAdapter(strSql, SqlConn)
            da.Fill(objDt)

            OpenSybaseDataTable = objDt
            objDt.Dispose()
        Finally
            SqlConn.Close()
        End Try

    End Function


    ''' <summary>
    ''' Uses the caller's connection. If that connection is closed, Fill opens it and closes it
    ''' again; if it is open, Fill leaves it open. Exceptions are not caught.
    ''' </summary>
    Public Function OpenOracleDataTable(ByVal strSql As String, ByVal SqlConn As System.Data.Odbc.OdbcConnection) As DataTable

        Dim objDt As DataTable = New DataTable
        Dim da As System.Data.Odbc.OdbcDataAdapter
        da = New System.Data.Odbc.OdbcDataAdapter(strSql, SqlConn)
        da.Fill(objDt)

        OpenOracleDataTable = objDt
        objDt.Dispose()
        da.Dispose()

    End Function

    ''' <summary>
    ''' OleDb counterpart of OpenOracleDataTable with the same connection handling.
    ''' </summary>
    Public Function OpenEXPRTRDataTable(ByVal strSql As String, ByVal SqlConn As OleDb.OleDbConnection) As DataTable

        Dim objDt As DataTable = New DataTable
        Dim da As OleDb.OleDbDataAdapter
        da = New OleDb.OleDbDataAdapter(strSql, SqlConn)
        da.Fill(objDt)

        OpenEXPRTRDataTable = objDt
        objDt.Dispose()
        da.Dispose()

    End Function


    ''' <summary>
    ''' ByRef is not used to replace the connection; it behaves like OpenOracleDataTable on the
    ''' given connection.
    ''' </summary>
    Public Function OpenODBCDataTable(ByRef aConnection As Odbc.OdbcConnection, ByVal strSql As String) As DataTable

        Dim objDt As DataTable = New DataTable
        Dim da As Odbc.OdbcDataAdapter
        da = New Odbc.OdbcDataAdapter(strSql, aConnection)
        da.Fill(objDt)

        OpenODBCDataTable = objDt
        objDt.Dispose()

    End Function

    ''' <summary>
    ''' Returns the DefaultView of the first result table. A statement with no result set makes
    ''' Tables(0) throw after the connection is closed.
    ''' </summary>
    Public Function OpenDataView(ByVal strSql As String) As DataView

        Dim objDs As DataSet = New DataSet
        Dim SqlConn As SqlConnection = New SqlConnection(getDSN(""))

        SqlConn.Open()

        Try
            Dim Da As SqlDataAdapter = New SqlDataAdapter(strSql, SqlConn)
            Da.Fill(objDs)

            OpenDataView = objDs.Tables(0).DefaultView
        Finally
            SqlConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a single-quoted SQL literal: "it's"
    ''' becomes "it''s".
    ''' </summary>
    Public Function AddGeresh(ByVal sText As String) As String
        Return Replace(sText, "'", "''")
    End Function

    ''' <summary>
    ''' Executes on the caller's open connection and hands back a live reader. The caller must close
    ''' it before running another command on that connection; disposing the command here does not
    ''' close the reader.
    ''' </summary>
    Public Function OpenDataReader(ByVal strSQL As String, ByRef SqlConn As SqlConnection) As SqlDataReader

        Dim objSqlCommand As SqlCommand
        Dim objDataReader As SqlDataReader

        objSqlCommand = New SqlCommand(strSQL, SqlConn)
        objDataReader = objSqlCommand.ExecuteReader()

        objSqlCommand.Dispose()

        objSqlCommand = Nothing

        Return objDataReader
    End Function

    ''' <summary>
    ''' Swaps the first two slash-separated parts without checking them, so "a/b/c" becomes "b/a/c",
    ''' for example dd/mm/yyyy to mm/dd/yyyy. Input without exactly three parts, or Nothing (the
    ''' Split throws and is caught), gives "".
    ''' </summary>
    Public Function FormatDateToUSAFormat(ByVal sDate As String) As String

        Dim sParsedDate() As String

        Try
            sParsedDate = sDate.Split("/")

            If sParsedDate.Length = 3 Then
                FormatDateToUSAFormat = sParsedDate(1) & "/" & sParsedDate(0) & "/" & sParsedDate(2)
            Else
                FormatDateToUSAFormat = ""
            End If

        Catch ex As Exception
            FormatDateToUSAFormat = ""
        End Try

    End Function

    ''' <summary>
    ''' Saves each table TableName(i) with selectCmd(i) inside one transaction on a new default
    ''' connection. UBound(TableName) drives the loop, so selectCmd needs at least as many entries.
    ''' The result is "" when every table saved, otherwise the first error message. A Nothing
    ''' DataSet returns a message without touching the database.
    ''' </summary>
    Public Function SaveDS(ByVal ds As DataSet, ByVal TableName() As String, ByVal selectCmd() As String) As String

        Dim SqlCmd As SqlCommandBuilder
        Dim i As Integer

        If IsNothing(ds) Then SaveDS = "Empty Data Set !" : Exit Function

        Dim SqlCom As New SqlCommand
        Dim SqlConn As New SqlConnection(getDSN(""))
        SqlConn.Open()
        SqlCom.Connection = SqlConn
        Dim SqlTrans As SqlTransaction = SqlConn.BeginTransaction()
        SqlCom.Transaction = SqlTrans
        Dim SqlDa As SqlDataAdapter

        SaveDS = ""

        For i = 0 To UBound(TableName)
            SqlCom.CommandText = selectCmd(i)
            ' One SqlCommand is reused for every adapter, with only its CommandText changing, so
            ' all tables share the same connection and transaction.
            SqlDa = New SqlDataAdapter(SqlCom)
            SqlCmd = New SqlCommandBuilder(SqlDa)
            Try
                SqlDa.Update(ds, TableName(i))
            Catch ex As Exception
                ' The first failure rolls back every table saved so far and stops the loop. Rows
                ' Update already wrote before the failure have had their changes accepted in ds,
                ' so after the rollback they no longer show as pending.
                SqlTrans.Rollback()
                SaveDS = ex.Message
                Exit For
            Finally
            End Try
        Next
        If SaveDS = "" Then SqlTrans.Commit()

        SqlConn.Close()

    End Function

    ''' <summary>
    ''' Save Data Set with Transaction
    ''' </summary>
    ''' <param name="ds">DataSet</param>
    ''' <param name="TableName">Tables array</param>
    ''' <param name="selectCmd">Select commnd array</param>
    ''' <param name="a_SqlTran">Transaction</param>
    ''' <returns>Empty string if succeded</returns>
    Public Function SaveDS(ByVal ds As DataSet, _
                            ByVal TableName() As String, _
                            ByVal selectCmd() As String, _
                            ByVal a_SqlTran As SqlTransaction) As String
        ' The first failing table returns at once without rolling back. Earlier tables' updates
        ' stay pending in a_SqlTran, and the caller must commit or roll back.
        Dim SqlCmd As SqlCommandBuilder
        Dim i As Integer

        Dim SqlCom As New SqlCommand
        Dim SqlConn As SqlConnection

        If ds Is Nothing Then Return "Empty Data Set !"
        If a_SqlTran Is Nothing Then Return "Sql Transaction object is nothing"

        SqlConn = a_SqlTran.Connection
        SqlCom.Connection = SqlConn
        SqlCom.Transaction = a_SqlTran

        Dim SqlDa As SqlDataAdapter

        SaveDS = ""

        For i = 0 To UBound(TableName)
            SqlCom.CommandText = selectCmd(i)
            SqlDa = New SqlDataAdapter(SqlCom)
            SqlCmd = New SqlCommandBuilder(SqlDa)
            Try
                SqlDa.Update(ds, TableName(i))
            Catch ex As Exception
                ' The pieces are joined without separators, for example "<error text>Error in
                ' Table :Orders" followed directly by "Sql Statment is : " and the select text.
                Return ex.Message & "Error in Table :" & TableName(i) & "Sql Statment is : " & selectCmd(i)
            Finally
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' ODBC counterpart of the first SaveDS, using the getSybaseDSN connection string with the same
    ''' transaction, stop-at-first-failure and return-value rules.
    ''' </summary>
    Public Function SaveSybaseDS(ByVal ds As DataSet, ByVal TableName() As String, ByVal selectCmd() As String) As String

        Dim SqlCmd As System.Data.Odbc.OdbcCommandBuilder
        Dim i As Integer

        If IsNothing(ds) Then SaveSybaseDS = "Empty Data Set !" : Exit Function

        Dim SqlCom As New System.Data.Odbc.OdbcCommand
        Dim SqlConn As New System.Data.Odbc.OdbcConnection(getSybaseDSN)
        SqlConn.Open()
        SqlCom.Connection = SqlConn
        Dim SqlTrans As System.Data.Odbc.OdbcTransaction = SqlConn.BeginTransaction()
        SqlCom.Transaction = SqlTrans
        Dim SqlDa As System.Data.Odbc.OdbcDataAdapter

        SaveSybaseDS = ""

        For i = 0 To UBound(TableName)
            SqlCom.CommandText = selectCmd(i)
            SqlDa = New System.Data.Odbc.OdbcDataAdapter(SqlCom)
            SqlDa.SelectCommand.CommandText = selectCmd(i)
            SqlCmd = New System.Data.Odbc.OdbcCommandBuilder(SqlDa)
            Try
                SqlDa.Update(ds, TableName(i))
            Catch ex As Exception
                SqlTrans.Rollback()
                SaveSybaseDS = ex.Message
                Exit For
            Finally
            End Try
        Next
        If SaveSybaseDS = "" Then SqlTrans.Commit()

        SqlConn.Close()

    End Function

    ''' <summary>
    ''' Saves DT in its own transaction on a new default connection. A non-zero iTimeout is set on
    ''' the select command; 0 keeps the default. The result is "" on success or the error message.
    ''' </summary>
    Public Function SaveDT(ByVal DT As DataTable, ByVal SelectCom As String, Optional iTimeout As Integer = 0) As String

        If IsNothing(DT) Then
            SaveDT = "Empty Data Table !"
            Exit Function
        End If

        Dim cmd As New SqlCommand
        Dim SqlConn As New SqlConnection(getDSN(""))
        Dim SqlDa As SqlDataAdapter
        Dim Save As SqlCommandBuilder

        SqlConn.Open()
        cmd.Connection = SqlConn
        Dim SqlTran As SqlTransaction = SqlConn.BeginTransaction()
        cmd.Transaction = SqlTran
        SaveDT = ""

        If iTimeout <> 0 Then
            cmd.CommandTimeout = iTimeout
        End If

        cmd.CommandText = SelectCom

        SqlDa = New SqlDataAdapter(cmd)
        Save = New SqlCommandBuilder(SqlDa)

        Try
            SqlDa.Update(DT)
        Catch ex As Exception
            SqlTran.Rollback()
            SaveDT = ex.Message
        Finally
        End Try

        If SaveDT = "" Then SqlTran.Commit()

        SqlConn.Close()

    End Function

    ''' <summary>
    ''' Runs inside the caller's transaction and never commits or rolls back, so a returned message
    ''' leaves the transaction for the caller to end. Nothing for DT or a_SqlTran returns a message
    ''' without touching the database.
    ''' </summary>
    Public Function SaveDT(ByVal DT As DataTable, ByVal SelectCom As String, ByVal a_SqlTran As SqlTransaction) As String
        If IsNothing(DT) Then Return "Empty Data Table !"
        If IsNothing(a_SqlTran) Then Return "Sql Transaction is empty !"

        Dim cmd As SqlCommand
        Dim SqlConn As SqlConnection
        Dim SqlDa As SqlDataAdapter
        Dim Save As SqlCommandBuilder

        SqlConn = a_SqlTran.Connection

        cmd = New SqlCommand
        cmd.Connection = SqlConn
        cmd.Transaction = a_SqlTran

        SaveDT = ""
        cmd.CommandText = SelectCom

        SqlDa = New SqlDataAdapter(cmd)
        Save = New SqlCommandBuilder(SqlDa)

        Try
            SqlDa.Update(DT)
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Same as the first SaveDT, but asConnStr is an appSettings key resolved by getDSN, and no
    ''' timeout is set.
    ''' </summary>
    Public Function SaveDT(ByVal DT As DataTable, ByVal SelectCom As String, ByVal asConnStr As String) As String

        If IsNothing(DT) Then
            SaveDT = "Empty Data Table !"
            Exit Function
        End If

        Dim cmd As New SqlCommand
        Dim SqlConn As New SqlConnection(getDSN(asConnStr))
        Dim SqlDa As SqlDataAdapter
        Dim Save As SqlCommandBuilder

        SqlConn.Open()
        cmd.Connection = SqlConn
        Dim SqlTran As SqlTransaction = SqlConn.BeginTransaction()
        cmd.Transaction = SqlTran
        SaveDT = ""
        cmd.CommandText = SelectCom

        SqlDa = New SqlDataAdapter(cmd)
        Save = New SqlCommandBuilder(SqlDa)

        Try
            SqlDa.Update(DT)
        Catch ex As Exception
            SqlTran.Rollback()
            SaveDT = ex.Message
        Finally
        End Try

        If SaveDT = "" Then SqlTran.Commit()

        SqlConn.Close()

    End Function

    ''' <summary>
    ''' ODBC counterpart of SaveDT, using the getSybaseDSN connection string: it commits only when
    ''' Update succeeds and rolls back otherwise.
    ''' </summary>
    Public Function SaveSybaseDT(ByVal DT As DataTable, ByVal SelectCom As String) As String

        If IsNothing(DT) Then
            SaveSybaseDT = "Empty Data Table !"
            Exit Function
        End If

        Dim cmd As New System.Data.Odbc.OdbcCommand
        Dim SqlConn As New System.Data.Odbc.OdbcConnection(getSybaseDSN)
        Dim SqlDa As System.Data.Odbc.OdbcDataAdapter
        Dim Save As System.Data.Odbc.OdbcCommandBuilder

        SqlConn.Open()
        cmd.Connection = SqlConn
        Dim SqlTran As System.Data.Odbc.OdbcTransaction = SqlConn.BeginTransaction()
        cmd.Transaction = SqlTran
        SaveSybaseDT = ""
        cmd.CommandText = SelectCom

        SqlDa = New System.Data.Odbc.OdbcDataAdapter(cmd)
        Save = New System.Data.Odbc.OdbcCommandBuilder(SqlDa)

        Try
            SqlDa.Update(DT)
        Catch ex As Exception
            SqlTran.Rollback()
            SaveSybaseDT = ex.Message
        Finally
        End Try

        If SaveSybaseDT = "" Then SqlTran.Commit()

        SqlConn.Close()

    End Function


End Class
