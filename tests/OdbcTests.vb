Imports System.Data.Odbc
Imports OutlookAttachment

''' <summary>DBUtil on its ODBC sources, here the PostgreSQL database through unixODBC.</summary>
Public Class OdbcTests
    ''' <summary>
    ''' Doc returns a single value, expected to be "Manifest" on every source below.
    ''' </summary>
    Private Const Doc As String = "SELECT FieldName1 FROM tbl_AssistTablesValues_new WHERE TableID = 699 AND AssistTableValueID = '5'"
    Private Const Scratch As String = "SELECT TableID, AssistTableValueID, FieldName1 FROM tbl_AssistTablesValues_new WHERE TableID = 88"

    ''' <summary>
    ''' Takes the first column of the first row, so it throws if the query returns no rows.
    ''' </summary>
    Private Shared Function First(ByVal table As DataTable) As String
        Return CStr(table.Rows(0)(0))
    End Function

    ''' <summary>
    ''' Reads the third column, which is FieldName1 in the Scratch query.
    ''' </summary>
    Private Shared Function Names(ByVal table As DataTable) As IEnumerable(Of String)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(2)))
    End Function

    <Fact>
    Public Sub DBUtilReadsItsOdbcSources()
        Dim util As New DBUtil
        ' The Sybase, Oracle and Access readers all reach the same database, so they give the same
        ' value.
        Assert.Equal("Manifest", First(util.OpenSybaseDataTable(Doc)))
        Assert.Equal("Manifest", First(util.OpenSybaseDataSet({Doc}, {"doc"}).Tables("doc")))
        Assert.Equal("Manifest", First(util.OpenOracleDataSet({Doc}, {"doc"}).Tables("doc")))
        Assert.Equal("Manifest", First(util.OpenAccessDataTable(Doc)))
        Using connection As New OdbcConnection(util.getCacheDSN())
            connection.Open()
            Assert.Equal("Manifest", util.GetScalarCache(connection, Doc))
            ' A failing query gives "" instead of throwing.
            Assert.Equal("", util.GetScalarCache(connection, "SELECT no_such_column FROM tbl_AssistTablesValues_new"))
            Assert.Equal("Manifest", First(util.OpenODBCDataTable(connection, Doc)))
            ' The argument order differs from OpenODBCDataTable: the SQL comes first and the
            ' connection second.
            Assert.Equal("Manifest", First(util.OpenOracleDataTable(Doc, connection)))
        End Using
    End Sub

    <Fact>
    Public Sub DBUtilWritesItsOdbcSources()
        Dim util As New DBUtil
        Assert.True(util.ExecuteSysbaseSQL("INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1) VALUES (88, 'a', 'one')"))
        Assert.False(util.ExecuteSysbaseSQL("INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID) VALUES (88, 'a')"))
        Using connection As New OdbcConnection(util.getOracleDSN())
            connection.Open()
            ' ExecuteOracleSQL returns "" on success and the error text on failure, unlike the
            ' Boolean returned by the other execute methods.
            Assert.Equal("", util.ExecuteOracleSQL("UPDATE tbl_AssistTablesValues_new SET FieldName2 = 'x' WHERE TableID = 88", connection))
            Assert.NotEqual("", util.ExecuteOracleSQL("UPDATE no_such_table SET a = 1", connection))
            Assert.True(util.ExecuteCacheSQL(connection, "UPDATE tbl_AssistTablesValues_new SET FieldName3 = 'y' WHERE TableID = 88"))
            Dim transaction = connection.BeginTransaction()
            Assert.True(util.ExecuteSysbaseSQL("UPDATE tbl_AssistTablesValues_new SET FieldName1 = 'uno' WHERE TableID = 88", transaction))
            transaction.Rollback()
        End Using
        Dim table = util.OpenSybaseDataTable(Scratch)
        table.Rows.Add(88, "b", "two")
        ' SaveSybaseDT inserts row 'b' and returns "" on success.
        Assert.Equal("", util.SaveSybaseDT(table, Scratch))
        Assert.Equal({"one", "two"}, Names(util.OpenSybaseDataTable(Scratch & " ORDER BY AssistTableValueID")))
        ' A row whose key is taken: the failure is returned, not thrown.
        table.Rows.Add(88, "a", "again")
        Assert.NotEqual("", util.SaveSybaseDT(table, Scratch))
        ' The failed row is still pending in the table, so the Access save fails the same way.
        Assert.NotEqual("", util.SaveAccessDT(table, Scratch))
        ' An update and a delete: the command builder needs the text key column.
        table = util.OpenAccessDataTable(Scratch & " AND AssistTableValueID = 'b'")
        table.Rows(0)(2) = "deux"
        Assert.Equal("", util.SaveAccessDT(table, Scratch))
        Assert.Equal({"one", "deux"}, Names(util.OpenSybaseDataTable(Scratch & " ORDER BY AssistTableValueID")))
        Dim data = util.OpenSybaseDataSet({Scratch & " AND AssistTableValueID = 'a'"}, {"scratch"})
        data.Tables("scratch").Rows(0).Delete()
        ' Deleting through the data set removes row 'a', leaving only 'deux'.
        Assert.Equal("", util.SaveSybaseDS(data, {"scratch"}, {Scratch}))
        Assert.Equal({"deux"}, Names(util.OpenSybaseDataTable(Scratch)))
    End Sub
End Class
