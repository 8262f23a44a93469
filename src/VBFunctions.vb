Imports System.Threading
Imports System.IO
Imports System.Configuration
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
#Region " code derived from shared projects "
'-- prj_ExchangeInterfaceOutlookAttachment.VBFunctions	 Reviewed on:  5/18/2010
Public Class VBFunctions
    ''' <summary>
    ''' Filled once per instance from the main database; GetAttachmentFromDB builds its output
    ''' folder from this value plus "Attachments\".
    ''' </summary>
    Public sFilesViewAttachPath As String = GetScalar("SELECT dbo.udf_AsistValue(2305696,'ViewAttachmentPath',2)")
    ''' <summary>
    ''' Overwrites or clears the Body of an existing tbl_Import_Attachment row matched on module
    ''' type, id and line number. No row is ever inserted, so a missing row changes nothing. On any
    ''' exception it waits 1500 ms and calls itself with one fewer retry. With the default 3 that
    ''' makes up to four attempts.
    ''' </summary>
    Public Sub File2SqlBlob(ByVal sModuleType As String, ByVal sModuleId As String, ByVal iLineNumber As Integer, ByVal sFileName As String, Optional ByVal DeleteBlob As Boolean = False, Optional ByVal iRetries As Integer = 3)
        Dim fs As FileStream = Nothing
        Dim cnn As SqlConnection = New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings("AttachmentConnectionString"))
        Try
            Dim cmd As SqlCommand

            If Not DeleteBlob Then
                cmd = New SqlCommand("UPDATE tbl_Import_Attachment SET Body=@Picture WHERE ModuleType = @ModuleType AND ModuleID = @ModuleID AND  LineNumber = @LineNumber", cnn)
                fs = New FileStream(sFileName, FileMode.Open, FileAccess.Read)
                Dim br As BinaryReader = New BinaryReader(fs)
                ' The whole file is read into memory in one call, and its bytes become the single
                ' @Picture value.
                Dim imgbin As Byte() = br.ReadBytes(fs.Length)
                Dim paramBin As SqlParameter
                ' The parameter is typed as Image, with its size set to the exact byte count read.
                ' For a 2,048-byte file the size is 2,048.
                paramBin = New SqlParameter("@Picture", SqlDbType.Image, imgbin.Length, _
                 ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), Nothing, _
                  DataRowVersion.Current, imgbin)
                cmd.Parameters.Add(paramBin)
                ' The file is closed before the connection opens, so it is not held open during
                ' the update.
                fs.Close()
                fs = Nothing
            Else
                cmd = New SqlCommand("UPDATE  tbl_Import_Attachment  SET Body=null WHERE ModuleType = @ModuleType AND ModuleID = @ModuleID AND  LineNumber = @LineNumber", cnn)
            End If
            cmd.Parameters.AddWithValue("@ModuleType", sModuleType)
            cmd.Parameters.AddWithValue("@ModuleID", sModuleId)
            cmd.Parameters.AddWithValue("@LineNumber", iLineNumber)
            cnn.Open()
            ' The command gets 120 seconds, since large bodies can take longer than the default
            ' timeout.
            cmd.CommandTimeout = 120
            cmd.ExecuteNonQuery()
            cnn.Close()
        Catch ex As Exception
            ' The file and connection are let go before the next try; the last failure is the caller's.
            If Not fs Is Nothing Then fs.Close()
            cnn.Close()
            ' Trace with the default: the retry count goes 3, 2, 1, 0, and the failure at 0 is
            ' rethrown with its original stack.
            If iRetries = 0 Then Throw
            System.Threading.Thread.Sleep(1500)
            File2SqlBlob(sModuleType, sModuleId, iLineNumber, sFileName, DeleteBlob, iRetries - 1)
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' The query runs against the DSN that DBUtil gives for "". Any exception is swallowed, and
    ''' callers see "" instead.
    ''' </summary>
    Public Shared Function GetScalar(ByVal lSsql As String) As String
        Dim db As New DBUtil
        Try
            Return SqlHelper.ExecuteScalar(db.getDSN(""), CommandType.Text, lSsql)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Same as the public overload, but the SQL takes parameters. GetLineNumber and GetModuleType
    ''' use it to pass their values rather than splice them into the text.
    ''' </summary>
    Private Shared Function GetScalar(ByVal lSsql As String, ByVal ParamArray params() As SqlParameter) As String
        Dim db As New DBUtil
        Try
            Return SqlHelper.ExecuteScalar(db.getDSN(""), CommandType.Text, lSsql, params)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Gives the next free line number for a module, as its current maximum plus one. The file
    ''' argument is matched against ModuleType. If the lookup returns "", numbering starts at 1. For
    ''' example, a maximum of 4 gives 5.
    ''' </summary>
    Public Function GetLineNumber(ByVal sShipmentNumber As String, ByVal sFile As String) As Long
        Dim TempLn As String
        Dim sSQL As String = "SELECT MAX(LineNumber) as LineNumber FROM tbl_027_ModuleAttachments WHERE   ModuleType=@ModuleType AND ModuleID=@ModuleID"
        TempLn = GetScalar(sSQL, New SqlParameter("@ModuleType", sFile), New SqlParameter("@ModuleID", sShipmentNumber))
        If TempLn = "" Then
            Return 1L
        Else
            Return CLng(TempLn) + 1L
        End If
    End Function
    Public Function DeleteAttachment(ByVal sModuleType As String, ByVal sModuleId As String, ByVal sLineNumber As String, ByVal sFileName As String) As String
        Dim db As New DBUtil

        Try
            Dim SQL As String = "DELETE FROM tbl_027_ModuleAttachments WHERE LineNumber=@LineNumber AND ModuleType=@ModuleType AND ModuleID=@ModuleID"
            ' The tbl_027_ModuleAttachments row is deleted first, on the main DSN. The
            ' tbl_Import_Attachment row is deleted only if that succeeds, using the separate
            ' attachment connection string. Success returns "", a failed delete returns a fixed
            ' message, and any other exception returns its own message.
            If ExecuteAttachmentDelete(db.getDSN(""), SQL, sModuleType, sModuleId, sLineNumber) Then
                SQL = "DELETE FROM tbl_Import_Attachment WHERE LineNumber=@LineNumber AND ModuleType=@ModuleType AND ModuleID=@ModuleID"
                If ExecuteAttachmentDelete(ConfigurationManager.AppSettings("AttachmentConnectionString"), SQL, sModuleType, sModuleId, sLineNumber) Then
                    Return ""
                Else
                    Return "Delete From db Failed!"
                End If
            Else
                Return "Delete From db Failed!"
            End If

        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Reports failure as False instead of throwing. A delete that matches no rows still returns
    ''' True.
    ''' </summary>
    Private Shared Function ExecuteAttachmentDelete(ByVal sConnection As String, ByVal sSQL As String, ByVal sModuleType As String, ByVal sModuleId As String, ByVal sLineNumber As String) As Boolean
        Try
            SqlHelper.ExecuteNonQuery(sConnection, CommandType.Text, sSQL, _
                New SqlParameter("@LineNumber", sLineNumber), _
                New SqlParameter("@ModuleType", sModuleType), _
                New SqlParameter("@ModuleID", sModuleId))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Copies a stored Body out to a file under the view path and returns that path, or "" if
    ''' writing fails. The connection and query run outside the Try, so their exceptions reach the
    ''' caller.
    ''' </summary>
    Public Function GetAttachmentFromDB(ByVal sModuleType As String, ByVal sModuleId As String, ByVal sLineNumber As String, ByVal sFileName As String) As String
        Dim cnn As SqlConnection = New SqlConnection(ConfigurationManager.AppSettings("AttachmentConnectionString"))
        cnn.Open()
        Dim sSQL As String = "SELECT Body FROM tbl_Import_Attachment WHERE  ModuleType = @ModuleType AND ModuleId = @ModuleId AND  LineNumber = @LineNumber"
        Dim res As String
        Dim cmd As SqlCommand
        Dim fs As FileStream = Nothing
        Dim r() As Byte
        Dim filePath As String

        cmd = New SqlCommand(sSQL, cnn)
        cmd.Parameters.AddWithValue("@ModuleType", sModuleType)
        cmd.Parameters.AddWithValue("@ModuleId", sModuleId)
        cmd.Parameters.AddWithValue("@LineNumber", sLineNumber)
        ' A missing row or a null body leaves r Nothing, which the write below turns into "".
        r = TryCast(cmd.ExecuteScalar, Byte())
        cnn.Close()
        Try

            filePath = sFilesViewAttachPath & "Attachments\" & sFileName
            ' Deleting first matters because OpenOrCreate does not truncate. Without it, a shorter
            ' body written over an older, longer file would leave old bytes at the end.
            If File.Exists(filePath) Then File.Delete(filePath)
            fs = New FileStream(filePath, FileMode.OpenOrCreate, FileAccess.Write)
            'Write the data to the file
            fs.Write(r, 0, r.Length)
            fs.Close()
            res = filePath
        Catch ex As Exception
            res = ""
        Finally
            If Not fs Is Nothing Then fs.Close()
            cmd.Dispose()
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Turns a shipment's WaybillType into the module type used to key attachments. Only an exact,
    ''' case-sensitive "MA" gives "MASTER". Every other value, including an empty or failed lookup,
    ''' gives "FILE".
    ''' </summary>
    Public Shared Function GetModuleType(ByVal i_shpNum As String) As String

        Dim str_moduleType As String = String.Empty

        Dim str_sql As String = String.Empty

        str_sql = "   " & vbNewLine & _
                  "SELECT WaybillType" & vbNewLine & _
                  "FROM Tbl_002_Shipment" & vbNewLine & _
                  "WHERE ShipmentNumber = @ShipmentNumber"


        Dim str_waybillType As String = fFixDBNull(GetScalar(str_sql, New SqlParameter("@ShipmentNumber", i_shpNum)))

        str_waybillType = IIf(String.IsNullOrEmpty(str_waybillType), "FILE", str_waybillType)

        If str_waybillType.Equals("MA") Then
            str_moduleType = "MASTER"
        Else
            str_moduleType = "FILE"
        End If


        Return str_moduleType

    End Function
    ''' <summary>
    ''' Converts a database value to text, mapping DBNull to "".
    ''' </summary>
    Public Shared Function fFixDBNull(ByVal sData1 As Object) As String
        If Not IsDBNull(sData1) Then
            Return CStr(sData1)
        End If
        Return ""
    End Function

 
End Class
#End Region
