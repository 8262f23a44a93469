' Holds a set of caller-assigned status values (row count, error number and text, line number,
' help link, connection string) and adds a string helper for reordering slash-separated dates.
' Each property simply reads or writes its private field with no validation or derived logic, so
' the values are whatever callers last stored. Until set, the Integer properties read 0 and the
' String properties read Nothing.
Imports System.Windows.Forms

Public Class Sqlca
    Private liRowsAffected As Integer
    Private liLineNumber As Integer
    Private lsErrorStr As String
    Private lsConnectionString As String
    Private lsHelpFileLink As String
    Private liErrNumber As Integer

    Public Property RowsAffected() As Integer
        Get
            Return Me.liRowsAffected
        End Get
        Set(ByVal Value As Integer)
            Me.liRowsAffected = Value
        End Set
    End Property

    Public Property ErrorStr() As String
        Get
            Return Me.lsErrorStr
        End Get
        Set(ByVal Value As String)
            Me.lsErrorStr = Value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return Me.lsConnectionString
        End Get
        Set(ByVal Value As String)
            Me.lsConnectionString = Value
        End Set
    End Property

    Public Property lineNumber() As Integer
        Get
            Return Me.liLineNumber
        End Get
        Set(ByVal Value As Integer)
            Me.liLineNumber = Value
        End Set
    End Property

    Public Property ErrNumber() As Integer
        Get
            Return Me.liErrNumber
        End Get
        Set(ByVal Value As Integer)
            Me.liErrNumber = Value
        End Set
    End Property

    Public Property HelpFileLink() As String
        Get
            Return Me.lsHelpFileLink
        End Get
        Set(ByVal Value As String)
            Me.lsHelpFileLink = Value
        End Set
    End Property

    ''' <summary>
    ''' Splits on "/" and swaps the first two parts, keeping the third, so "a/b/c" becomes "b/a/c".
    ''' The parts are not checked to be numbers or valid dates.
    ''' </summary>
    Public Function FormatDateToUSAFormat(ByVal sDate As String) As String
        Try

            Dim split_seperator = sDate.Split("/")

            If split_seperator.Length = 3 Then

                'Returning proper USA Format MM/DD/YYYY
                Return split_seperator(1) + "/" + split_seperator(0) + "/" + split_seperator(2)
            Else
                ' Any other part count returns an empty string, for example "1-2-3" (one part) or
                ' "1/2/3/4" (four parts).
                Return ""
            End If
        Catch ex As Exception
            ' Failures such as sDate being Nothing, which makes Split throw, are swallowed and
            ' also yield an empty string.
            Return ""
        End Try

    End Function
End Class
