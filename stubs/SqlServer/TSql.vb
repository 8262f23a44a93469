' Part of the SQL Server stand-in: rewrites the T-SQL forms the program sends into PostgreSQL.
' dbo., ISNULL, GETDATE and + on strings are objects of the schema (db/schema.sql), not rewritten.
Imports System.Text.RegularExpressions

Public Module TSql
    Private Const Opts As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline

    Private Const SetOption As String = "\bSET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)\s*;?"

    ''' <summary>
    ''' Takes the browse-mode SET statements out of a batch, reporting what those before its statement
    ''' set; those after it (which undo them) are handed back, to be taken once the statement has run.
    ''' </summary>
    Public Function TakeSetOptions(ByVal sql As String, ByRef formatOnly As Boolean, ByRef browse As Boolean, ByRef trailing As String) As String
        Dim tail = Regex.Match(sql, "(\s*" & SetOption & ")+\s*$", Opts)
        trailing = If(tail.Success AndAlso tail.Index > 0, tail.Value, "")
        If trailing <> "" Then sql = sql.Substring(0, tail.Index)
        Dim fmt = formatOnly, brw = browse
        sql = Regex.Replace(sql, SetOption, Function(m As Match)
                                                Dim onOff = m.Groups(2).Value.ToUpperInvariant() = "ON"
                                                If m.Groups(1).Value.ToUpperInvariant() = "FMTONLY" Then fmt = onOff Else brw = onOff
                                                Return " "
                                            End Function, Opts)
        formatOnly = fmt
        browse = brw
        Return sql
    End Function

    Public Function Translate(ByVal sql As String) As String
        sql = Regex.Replace(sql, "\bwith\s*\(\s*nolock\s*\)", " ", Opts)
        sql = Regex.Replace(sql, "\[([^\]]+)\]", "$1")
        sql = Regex.Replace(sql, "\bconvert\s*\(\s*varchar\s*,\s*([\w.]+)\s*,\s*103\s*\)", "to_char($1, 'DD/MM/YYYY')", Opts)
        Dim top = Regex.Match(sql, "^\s*select\s+top\s+(\d+)\s+(.*?)[\s;]*$", Opts)
        If top.Success Then sql = "select " & top.Groups(2).Value & " limit " & top.Groups(1).Value
        Dim exec = Regex.Match(sql, "^\s*exec(?:ute)?\s+([\w.]+)\s*(.*?)[\s;]*$", Opts)
        If exec.Success Then
            Dim args = Regex.Matches(exec.Groups(2).Value, "@(\w+)\s*=\s*('(?:[^']|'')*'|[^,\s]+)")
            sql = ProcedureCall(exec.Groups(1).Value, args.Cast(Of Match)().Select(Function(a) a.Groups(1).Value & " => " & a.Groups(2).Value))
        End If
        Return sql
    End Function

    ''' <summary>A stored procedure is a set-returning function of the same name, called with named arguments.</summary>
    Public Function ProcedureCall(ByVal name As String, ByVal arguments As IEnumerable(Of String)) As String
        Return "SELECT * FROM " & name & "(" & String.Join(", ", arguments) & ")"
    End Function
End Module
