Imports System.Data.SqlClient
Imports OutlookAttachment

''' <summary>Version, reference length, closing, and the public helpers.</summary>
Public Class HelperTests

    ''' <summary>
    ''' Ui.Run executes the body on the shared UI thread and rethrows any failure here. Ui.Messages
    ''' holds each message box text that the watcher timer started by Open has caught.
    ''' </summary>
    <Fact>
    Public Sub DoubleClickingTheDocTypeLabelShowsTheVersion()
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   ' Raise calls the label's protected OnDoubleClick through reflection, just as a
                   ' real double-click would.
                   Ui.Raise(f.lblDocType, "OnDoubleClick", EventArgs.Empty)
                   ' The format string puts the line break at {0} and the assembly version at {1},
                   ' so the only message expected is the version line followed by an empty
                   ' description.
                   Assert.Equal({String.Format(" Current Version: {1}{0} Description: {0}", vbNewLine, GetType(Form1).Assembly.GetName().Version)}, ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheReferenceStopsAt51Characters()
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   ' Sets the whole text, then types one more character. The function returns
                   ' Handled, which is True when the form refuses the keystroke.
                   Dim key = Function(text As String)
                                 f.txt_reference.Text = text
                                 Dim press As New KeyPressEventArgs("x"c)
                                 Ui.Raise(f.txt_reference, "OnKeyPress", press)
                                 Return press.Handled
                             End Function
                   ' At 50 characters the keystroke is still let through, and at 51 it is refused.
                   ' These two lines pin the boundary on both sides.
                   Assert.False(key(New String("r"c, 50)))
                   Assert.True(key(New String("r"c, 51)))
               End Sub)
    End Sub

    ''' <summary>Starts a process of the given name (a copy of sleep), as a program of that name.</summary>
    Private Shared Function StartProgram(ByVal name As String) As Process
        ' The copy is named as the program, so the process list shows that name. It is copied only
        ' once and reused by later calls.
        Dim program = Path.Combine(Path.GetTempPath(), name)
        If Not File.Exists(program) Then File.Copy("/bin/sleep", program)
        ' The argument 60 keeps the process alive for a minute, long enough for any test. It is
        ' started directly, not through the shell.
        Return Process.Start(New ProcessStartInfo(program, "60") With {.UseShellExecute = False})
    End Function

    <Fact>
    Public Sub ClosingAfterAWordFileEndsTheWordStartedSince()
        ' Mail first empties the folder, so this one-byte c.doc is the only file offered.
        Ui.Mail("c.doc", New Byte() {1})
        Dim word = StartProgram("WINWORD")
        Try
            Ui.Run(Sub(ui)
                       Dim f = ui.Open()
                       Ui.Check(f.FilesCheckedList, "c.doc")
                       f.Close()
                       ' Closing the form must leave the Word control field set to Nothing.
                       Assert.Null(f.WinWordControl1)
                   End Sub)
            ' The WINWORD-named process must exit within five seconds of the form closing.
            Assert.True(word.WaitForExit(5000))
        Finally
            ' The process is killed only if it is still running, so a failed assertion leaves no
            ' stray process behind.
            If Not word.HasExited Then word.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub ProcCountCountsAProgramsProcesses()
        Dim started = {StartProgram("oaproccount"), StartProgram("oaproccount")}
        Try
            ' Two processes run under this name. The ".exe" suffix in the argument still matches
            ' them.
            Assert.Equal(2, Form1.ProcCount("oaproccount.exe"))
            ' With "Report" as the second argument, the same running program counts 0.
            Assert.Equal(0, Form1.ProcCount("oaproccount", "Report"))
        Finally
            For Each p In started
                p.Kill()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub DatesTurnFromDayMonthToMonthDayAndQuotesDouble()
        Dim util As New DBUtil
        Dim sqlca As New Sqlca
        ' Only day/month/year input is turned around. An ISO date or Nothing gives "".
        Assert.Equal({"12/25/2023", "", ""}, {sqlca.FormatDateToUSAFormat("25/12/2023"), sqlca.FormatDateToUSAFormat("2023-12-25"), sqlca.FormatDateToUSAFormat(Nothing)})
        ' DBUtil's version likewise gives "" for a date without a year.
        Assert.Equal({"12/25/2023", "", ""}, {util.FormatDateToUSAFormat("25/12/2023"), util.FormatDateToUSAFormat("25/12"), util.FormatDateToUSAFormat(Nothing)})
        ' Each single quote is doubled, as a SQL string literal needs.
        Assert.Equal("it''s", util.AddGeresh("it's"))
    End Sub

    Private Const Departments As String = "SELECT AssistTableValueID, FieldName1 FROM tbl_AssistTablesValues_new WHERE TableID = 615 ORDER BY AssistTableValueID"

    <Fact>
    Public Sub DBUtilReadsTheMainDatabase()
        Dim util As New DBUtil
        Dim expected = {"AI", "AM", "OI"}
        ' Projects the first column of each row to a string, so every overload's result can be
        ' compared with the same codes.
        Dim codes = Function(t As DataTable) t.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray()
        Assert.Equal(expected, codes(util.OpenDataTable(Departments)))
        Assert.Equal(expected, codes(util.OpenDataTable(Departments, IsolationLevel.ReadCommitted)))
        Assert.Equal(expected, codes(util.OpenDataTable(Departments, "")))
        Assert.Equal(expected, util.OpenDataView(Departments).Cast(Of DataRowView)().Select(Function(r) CStr(r(0))))
        Dim sets = {util.OpenDataSet({Departments, ""}, {"dep", "none"}), util.OpenDataSet({Departments}, {"dep"}, ""), Nothing}
        Using connection As New SqlConnection(util.getDSN())
            connection.Open()
            Dim transaction = connection.BeginTransaction()
            ' This set is read inside the transaction, but it is checked only after the connection
            ' has closed.
            sets(2) = util.OpenDataSet({Departments}, {"dep"}, transaction)
            Assert.Equal(expected, codes(util.OpenDataTable(transaction, Departments)))
            ' A failing query inside the transaction gives Nothing instead of throwing.
            Assert.Null(util.OpenDataTable(transaction, "SELECT no_such_column FROM tbl_AssistTablesValues_new"))
            transaction.Rollback()
            ' After the rollback, the connection can still serve a reader, which returns the rows
            ' in the query's order.
            Using reader = util.OpenDataReader(Departments, connection)
                Assert.True(reader.Read())
                Assert.Equal("AI", reader.GetString(0))
            End Using
        End Using
        For Each ds In sets
            Assert.Equal(1, ds.Tables.Count)
            Assert.Equal(expected, codes(ds.Tables("dep")))
        Next
    End Sub

    <Fact>
    Public Sub DBUtilWritesTheMainDatabase()
        Dim util As New DBUtil
        Dim query = "SELECT TableID, AssistTableValueID, FieldName1 FROM tbl_AssistTablesValues_new WHERE TableID = 77"
        ' ExecuteSQL reports success as True.
        Assert.True(util.ExecuteSQL("INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1) VALUES (77, 'a', 'one')"))
        ' Repeating key 'a' without FieldName1 fails. The failure comes back as False, not as an
        ' exception.
        Assert.False(util.ExecuteSQL("INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID) VALUES (77, 'a')"))
        Using connection As New SqlConnection(util.getDSN())
            connection.Open()
            Dim transaction = connection.BeginTransaction()
            ' The update inside the transaction succeeds but is rolled back, so row 'a' keeps
            ' 'one' for the steps below.
            Assert.True(util.ExecuteSQL("UPDATE tbl_AssistTablesValues_new SET FieldName1 = 'uno' WHERE TableID = 77", transaction))
            transaction.Rollback()
        End Using
        ' The CType selects the transaction overload. A Nothing transaction makes the call return
        ' False.
        Assert.False(util.ExecuteSQL("UPDATE tbl_AssistTablesValues_new SET FieldName1 = 'x'", CType(Nothing, SqlTransaction)))

        Dim table = util.OpenDataTable(query)
        table.Rows(0)("FieldName1") = "first"
        table.Rows.Add(77, "b", "two")
        ' SaveDT writes both the edit and the new row, using the query to build its commands. An
        ' empty string means success.
        Assert.Equal("", util.SaveDT(table, query))
        table = util.OpenDataTable(query & " ORDER BY AssistTableValueID")
        Assert.Equal({"first", "two"}, table.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("FieldName1"))))

        table.Rows(1).Delete()
        Dim ds As New DataSet
        ds.Tables.Add(table)
        ' The table is renamed after being added, and SaveDS matches it to its query by that name
        ' at the same index.
        table.TableName = "values"
        Assert.Equal("", util.SaveDS(ds, {"values"}, {query}))
        ' The row deleted in memory is deleted from the database, leaving only 'a'.
        Assert.Equal(1, util.OpenDataTable(query).Rows.Count)
        ' A row deleted since it was read: the conflict is returned, not thrown.
        Dim stale = util.OpenDataTable(query)
        Assert.True(util.ExecuteSQL("DELETE FROM tbl_AssistTablesValues_new WHERE TableID = 77"))
        stale.Rows(0)("FieldName1") = "late"
        ' The update finds no row to change, and that conflict comes back as a non-empty message.
        Assert.NotEqual("", util.SaveDT(stale, query))

        Dim result As Object = Nothing
        Dim parameters(9) As DBUtil.StructParametes
        ' Only the first of the ten slots is filled. It carries TableID 615, the same table the
        ' Departments query reads.
        parameters(0) = util.AddParameter("@TableID", SqlDbType.Int, 4, "", 615)
        ' ExecuteSP returns True and fills result through its ByRef argument.
        Assert.True(util.ExecuteSP("sp_GetTableFromAssistByTableID", parameters, result))
        Assert.Contains(CStr(result), {"AI", "AM", "OI"})
    End Sub
End Class
