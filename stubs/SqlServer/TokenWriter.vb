' Part of the SQL Server stand-in: writes the TDS tokens of a response (MS-TDS 2.2.7), little-endian.
Imports System.IO
Imports System.Text

Public Enum ColumnKind
    Int16
    Int32
    Int64
    Bit
    Float
    DateTime
    Text
    Binary
End Enum

''' <summary>One column of a result, with where it comes from when the client asks for key information.</summary>
Public Class ResultColumn
    Public Name As String
    Public Kind As ColumnKind
    Public TableNumber As Integer
    Public BaseName As String
    Public IsKey As Boolean
    Public IsIdentity As Boolean
    ''' <summary>Text longer than nvarchar(4000) holds, sent as nvarchar(max).</summary>
    Public IsLong As Boolean
End Class

Public Class TokenWriter
    Public Const DoneMore As Integer = &H1
    Public Const DoneError As Integer = &H2
    Public Const DoneCount As Integer = &H10
    Public Const DoneAttention As Integer = &H20
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public ReadOnly Buffer As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(Buffer, Encoding.Unicode)

    Public Sub BVarChar(ByVal text As String)
        w.Write(CByte(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Public Sub USVarChar(ByVal text As String)
        w.Write(CUShort(text.Length))
        w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ''' <summary>A token whose body starts with its USHORT length.</summary>
    Private Sub Sized(ByVal token As Byte, ByVal body As Action(Of TokenWriter))
        Dim inner As New TokenWriter()
        body(inner)
        w.Write(token)
        w.Write(CUShort(inner.Buffer.Length))
        w.Write(inner.Buffer.ToArray())
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        Sized(&HE3, Sub(t)
                         t.w.Write(type)
                         t.BVarChar(newValue)
                         t.BVarChar(oldValue)
                     End Sub)
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As Byte(), ByVal oldValue As Byte())
        Sized(&HE3, Sub(t)
                         t.w.Write(type)
                         t.w.Write(CByte(newValue.Length))
                         t.w.Write(newValue)
                         t.w.Write(CByte(oldValue.Length))
                         t.w.Write(oldValue)
                     End Sub)
    End Sub

    Public Sub CollationChange()
        EnvChange(7, Collation, New Byte() {})
    End Sub

    Public Sub LoginAck()
        Sized(&HAD, Sub(t)
                         t.w.Write(CByte(1))
                         t.w.Write(New Byte() {&H74, 0, 0, 4})
                         t.BVarChar("Microsoft SQL Server")
                         t.w.Write(New Byte() {16, 0, 0, 0})
                     End Sub)
    End Sub

    Public Sub [Error](ByVal message As String)
        Sized(&HAA, Sub(t)
                         t.w.Write(50000)
                         t.w.Write(CByte(1))
                         t.w.Write(CByte(16))
                         t.USVarChar(message)
                         t.BVarChar("SqlServer")
                         t.BVarChar("")
                         t.w.Write(1)
                     End Sub)
    End Sub

    ''' <summary>
    ''' DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF). Mono's SqlClient ignores the row count
    ''' when the current command is a SELECT (&amp;HC1).
    ''' </summary>
    Public Sub Done(ByVal token As Byte, ByVal status As Integer, ByVal count As Long, Optional ByVal command As UShort = &HC1)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(command)
        w.Write(count)
    End Sub

    Public Sub ReturnStatus(ByVal value As Integer)
        w.Write(CByte(&H79))
        w.Write(value)
    End Sub

    Public Sub ColumnMetadata(ByVal columns As IList(Of ResultColumn))
        w.Write(CByte(&H81))
        w.Write(CUShort(columns.Count))
        For Each c In columns
            w.Write(0)
            ' Every column is flagged nullable, unlike SQL Server, which clears that bit for a NOT
            ' NULL column.
            w.Write(CUShort(&H9 Or If(c.IsIdentity, &H10, 0)))
            Select Case c.Kind
                Case ColumnKind.Int16 : w.Write(New Byte() {&H26, 2})
                Case ColumnKind.Int32 : w.Write(New Byte() {&H26, 4})
                Case ColumnKind.Int64 : w.Write(New Byte() {&H26, 8})
                Case ColumnKind.Bit : w.Write(New Byte() {&H68, 1})
                Case ColumnKind.Float : w.Write(New Byte() {&H6D, 8})
                Case ColumnKind.DateTime : w.Write(New Byte() {&H6F, 8})
                Case ColumnKind.Binary : w.Write(New Byte() {&HA5, &HFF, &HFF})
                Case Else
                    w.Write(CByte(&HE7))
                    ' Text columns are announced only as nvarchar(4000) or nvarchar(max), with the
                    ' one collation, unlike SQL Server, which sends each column's declared length
                    ' and collation.
                    w.Write(If(c.IsLong, &HFFFFUS, 8000US))
                    w.Write(Collation)
            End Select
            BVarChar(c.Name)
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO: the base table and column of each column, for browse mode.</summary>
    Public Sub BrowseInfo(ByVal tables As IList(Of String), ByVal columns As IList(Of ResultColumn))
        Sized(&HA4, Sub(t)
                         For Each table In tables
                             t.w.Write(CByte(1))
                             t.USVarChar(table)
                         Next
                     End Sub)
        Sized(&HA5, Sub(t)
                         For i = 0 To columns.Count - 1
                             Dim c = columns(i)
                             Dim different = c.BaseName IsNot Nothing AndAlso c.BaseName <> c.Name
                             t.w.Write(CByte(i + 1))
                             t.w.Write(CByte(c.TableNumber))
                             t.w.Write(CByte(If(c.TableNumber = 0, &H4, 0) Or If(c.IsKey, &H8, 0) Or If(different, &H20, 0)))
                             If different Then t.BVarChar(c.BaseName)
                         Next
                     End Sub)
    End Sub

    Public Sub Row(ByVal columns As IList(Of ResultColumn), ByVal values As Object())
        w.Write(CByte(&HD1))
        For i = 0 To columns.Count - 1
            Dim v = values(i)
            Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
            Select Case columns(i).Kind
                Case ColumnKind.Int16 : If isNull Then w.Write(CByte(0)) Else w.Write(CByte(2)) : w.Write(CShort(v))
                Case ColumnKind.Int32 : If isNull Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(CInt(v))
                Case ColumnKind.Int64 : If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CLng(v))
                Case ColumnKind.Bit : If isNull Then w.Write(CByte(0)) Else w.Write(CByte(1)) : w.Write(CBool(v))
                Case ColumnKind.Float : If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CDbl(v))
                Case ColumnKind.DateTime
                    If isNull Then
                        w.Write(CByte(0))
                    Else
                        Dim d As DateTime = If(TypeOf v Is DateOnly, CType(v, DateOnly).ToDateTime(TimeOnly.MinValue), CDate(v))
                        w.Write(CByte(8))
                        w.Write(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays))
                        w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3)))
                    End If
                Case Else
                    Dim bytes As Byte() = If(isNull, Nothing, If(TypeOf v Is Byte(), DirectCast(v, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
                    If columns(i).Kind = ColumnKind.Text AndAlso Not columns(i).IsLong Then
                        w.Write(If(isNull, &HFFFFUS, CUShort(bytes.Length)))
                        If Not isNull Then w.Write(bytes)
                    ElseIf isNull Then
                        w.Write(ULong.MaxValue)
                    Else
                        w.Write(CULng(bytes.Length))
                        If bytes.Length > 0 Then
                            w.Write(bytes.Length)
                            w.Write(bytes)
                        End If
                        w.Write(0)
                    End If
            End Select
        Next
    End Sub
End Class
