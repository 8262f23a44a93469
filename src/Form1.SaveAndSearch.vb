Imports System.IO
Imports System.Threading
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Merges several PDF files into one file named after the shipment and document type. It writes
    ''' a batch file that runs the Java class Concat from lsJARFilePath, then runs that batch file
    ''' hidden and waits for it. It returns an empty string on success or when there is nothing to
    ''' merge, and an error text otherwise, so callers must check the result.
    ''' </summary>
    Private Function UnionFiles(ByVal lsAppendFiles As String, ByVal sShipmentNumber As String, ByVal sDocType As String) As String
        Dim sCurrentFile As String = ""
        Dim sErrorMessage As String = ""

        Try
            If lsAppendFiles <> "" Then

                ' Only a list with a separator is merged. A single path yields no pieces beyond
                ' the first, so nothing is written and the empty string comes back. The output and
                ' batch files share one base name, sFilesPath & shipment & "_" & doc type, with
                ' ".pdf" and ".bat" added.
                If lsAppendFiles.Split("$").Length > 1 Then
                    Dim oConcatCmd As New System.Text.StringBuilder
                    sCurrentFile = sFilesPath & sShipmentNumber & "_" & sDocType
                    Dim wr As StreamWriter = File.CreateText(sCurrentFile + ".bat")
                    oConcatCmd.Append("java -cp ")
                    oConcatCmd.Append("""" + lsJARFilePath + """")
                    oConcatCmd.Append(" Concat ")
                    oConcatCmd.Append("""" + sCurrentFile + ".pdf"" ")
                    ' The input list is paths joined by "$$$". Replacing each "$$$" with
                    ' quote-space-quote and wrapping the whole in quotes makes one quoted argument
                    ' per file. For example, a.pdf$$$b.pdf becomes "a.pdf" "b.pdf", placed after
                    ' the quoted output path.
                    oConcatCmd.Append("""" + lsAppendFiles.Replace("$$$", """ """) + """")
                    wr.Write(oConcatCmd.ToString())
                    wr.Flush()
                    wr.Close()
                    ' The last argument True makes Shell block until the batch process ends. The
                    ' existence check below therefore runs after the merge has finished, not while
                    ' it is still writing.
                    Shell("""" + sCurrentFile + ".bat""", AppWinStyle.Hide, True)
                    Thread.Sleep(500)
                    ' The batch file is deleted only when the merged PDF exists. If the PDF is
                    ' missing, the .bat stays in the folder and the caller gets "Union PDF File
                    ' Not Found".
                    If File.Exists(sCurrentFile + ".pdf") = True Then
                        File.Delete(sCurrentFile + ".bat")
                    Else
                        sErrorMessage = "Union PDF File Not Found"
                    End If

                End If

            End If

        Catch ex As Exception
            ' Any exception, such as a failure to create the batch file, is returned as its
            ' message instead of being raised.
            sErrorMessage = ex.Message
        End Try
        Return sErrorMessage

    End Function


    ''' <summary>
    ''' Stores a file from the working folder as a shipment attachment in three steps. First it
    ''' inserts a metadata row into tbl_027_ModuleAttachments on the default connection. Then it
    ''' inserts a row into tbl_Import_Attachment on the AttachmentConnectionString connection. Last
    ''' it writes the file bytes through File2SqlBlob. All three are keyed by module type, shipment
    ''' number and line number. The return is "" on success, or a message tagged (1) for an
    ''' exception, (2) for the first insert and (3) for the second.
    ''' </summary>
    Private Function SaveFileToAttachment(ByVal sShipmentNumber As String, ByVal sDocType As String, ByVal sFileName As String, ByVal i_reference As String, Optional ByVal FilePath As String = "", Optional ByVal i_printWithCode As String = "NULL") As String

        Dim oVbFunctions As VBFunctions
        Dim sSql As String
        Dim oDbUtil As DBUtil = New DBUtil
        Dim sFilesPathTemp As String
        Dim lLineNumber As Long
        Dim sErrorMessage As String
        Dim sDescription As String = ""
        Dim sNewFileName As String
        Dim sExsistFileName As String
        Dim sModuleType As String
        Dim DocTypecode As String
        Dim scalar As String

        oVbFunctions = New VBFunctions()

        sErrorMessage = ""
        DocTypecode = ""
        sNewFileName = ""

        Try
            ' An empty FilePath falls back to sFilesPath. Folder and file name are joined by plain
            ' concatenation, so the folder value must end with its separator.
            sFilesPathTemp = IIf(FilePath = "", sFilesPath, FilePath)
            sExsistFileName = sFilesPathTemp & sFileName


            Dim CmdSelect = " SELECT dbo.UDF_IsFileAmilutOnly('" & Replace(sShipmentNumber, "'", "''") & "') as amilutcount"
            scalar = GetScalar(CmdSelect)

            ' A result of Nothing or zero from UDF_IsFileAmilutOnly looks up the doc type
            ' description with code 699. Any other count uses 5000126.
            If scalar Is Nothing Or scalar = 0 Then
                DocTypecode = GetDocTypeDesc(sDocType, 699)
            Else
                DocTypecode = GetDocTypeDesc(sDocType, 5000126)
            End If

            ' The stored name is description, shipment, doc type and the original extension. For
            ' example, description INV, shipment S123, doc type 5 and scan.pdf give
            ' INV_S123_5.pdf. An empty description drops the prefix and gives S123_5.pdf.
            sNewFileName = IIf(fFixDBNull(DocTypecode) = "", "", DocTypecode & "_") & sShipmentNumber & "_" & sDocType & Path.GetExtension(sFileName)

            ' The source file is checked only after the lookups above. Exit Try jumps to Finally,
            ' so no row is inserted when the file is missing.
            If Not File.Exists(sExsistFileName) Then
                sErrorMessage = "File : " & sExsistFileName & " not found"
                Exit Try
            End If

            sModuleType = VBFunctions.GetModuleType(sShipmentNumber)
            ' The line number fetched here is the shared key. The same value goes into both
            ' inserts and the blob write, so it must not change between these steps.
            lLineNumber = oVbFunctions.GetLineNumber(sShipmentNumber, sModuleType)

            sDescription = GetDescription()

            sSql = "INSERT INTO tbl_027_ModuleAttachments ("
            sSql += "ModuleType, "
            sSql += "ModuleID, "
            sSql += "LineNumber, "
            sSql += "DateAdded, "
            sSql += "AddedbyUser, "
            sSql += "Description, "
            sSql += "FileName, "
            sSql += "Path, "
            sSql += "FileSize, " 'tbl_027_ModuleAttachments.FileSize
            sSql += "DocType, "
            sSql += "Reference" + ", "
            sSql += "PrintWith"

            sSql += ") VALUES ("
            sSql += "'" & sModuleType & "',"
            sSql += "'" & Replace(sShipmentNumber, "'", "''") & "',"
            sSql += lLineNumber & ","
            sSql += "getdate(),"
            sSql += "'" & Replace(UserID, "'", "''") & "',"
            sSql += "'" & Replace(sDescription, "'", "''") & "',"
            sSql += "'" & Replace(sNewFileName, "'", "''") & "',"
            ' The Path column is written as an empty string. The file content is kept in the blob
            ' instead.
            sSql += "''" & ","
            ' FileLen gives the size in bytes of the source file on disk, not of the renamed copy.
            sSql += FileLen(sExsistFileName) & ","
            sSql += "'" & Replace(sDocType, "'", "''") & "',"
            ' i_reference and i_printWithCode are placed in the SQL without quotes. Callers must
            ' pass ready SQL literals, such as a number or the word NULL. The default "NULL"
            ' stores a database NULL in PrintWith.
            sSql += "" & i_reference & ","

            sSql += " " & i_printWithCode & " )"

            If oDbUtil.ExecuteSQL(sSql, "", -1, True) Then

                sSql = "INSERT INTO tbl_Import_Attachment ("
                sSql += "ModuleType,"
                sSql += "ModuleID,"
                sSql += "LineNumber "
                sSql += ") VALUES ("

                sSql += "'" & sModuleType & "',"
                sSql += "'" & Replace(sShipmentNumber, "'", "''") & "',"
                sSql &= lLineNumber

                sSql += ")"

                ' The second insert goes to the connection named in the AttachmentConnectionString
                ' app setting. It runs only after the first insert reports success.
                If oDbUtil.ExecuteSQL(sSql, _
                    System.Configuration.ConfigurationSettings.AppSettings("AttachmentConnectionString"), -1, True) Then

                    ' The bytes are written last, so a row exists in both tables before the
                    ' content is attached. The final False is passed through to File2SqlBlob as
                    ' given.
                    oVbFunctions.File2SqlBlob(sModuleType, sShipmentNumber, lLineNumber, sExsistFileName, False)

                    sErrorMessage = ""
                Else
                    sErrorMessage = "Error occured during SaveFileToAttachment(3) : the file's content was not saved"
                End If
            Else
                sErrorMessage = "Error occured during SaveFileToAttachment(2) : the attachment was not saved"
            End If

        Catch ex As Exception
            sErrorMessage = "Error occured during SaveFileToAttachment(1) : " & ex.Message
        Finally

            ' Finally drops the DBUtil reference on every path, including the early Exit Try.
            oDbUtil = Nothing

        End Try
        Return sErrorMessage


    End Function


    ''' <summary>
    ''' Runs when focus leaves either the waybill or the shipment box. PrintWithAction runs first,
    ''' then Init_txtFileAWB with the same sender. A non-empty message is shown as a critical box.
    ''' Exceptions are caught and ignored, so nothing is shown for them.
    ''' </summary>
    Private Sub txtFileAWB_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WaybillNumber.Leave, ShipmentNumber.Leave
        Dim sErrorMessage As String = ""

        Try
            PrintWithAction()

            sErrorMessage = Init_txtFileAWB(sender, e)

            If sErrorMessage <> "" Then
                MsgBox(sErrorMessage, MsgBoxStyle.Critical)
                Exit Sub
            End If


        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Builds the grid search query as a UNION of three SELECTs with matching columns. The first
    ''' reads tbl_002_shipment, the second reads Tbl_005_Amilut joined to Tbl_005_0102, and the
    ''' third reads Tbl_005_Amilut joined to tbl_005_Consignment. On an exception it shows a message
    ''' and returns "".
    ''' </summary>
    Private Function BuildSql(ByVal sFiledName As String, ByVal sFiledValue As String) As String
        Dim sSqlShpWaybill As String
        Dim sSqlWaybill1 As String = ""
        Dim sSqlAmilut1 As String = ""
        BuildSql = ""

        Dim sSQL1 As String
        Dim sSQL2 As String
        Dim sSQLUnion As String

        Try
            ' Dashes are removed and quotes doubled before the value goes into the SQL text. For
            ' example, 123-4567 is searched as 1234567.
            sFiledValue = sFiledValue.Replace("-", "")
            sFiledValue = sFiledValue.Replace("'", "''")

            ' For WaybillNumber, fragment {3} adds an OR on WaybillDigits and closes the extra
            ' parenthesis opened in the first SELECT. The Amilut parts compare against their own
            ' waybill columns. For any other field name, the name is used as a column of both
            ' tbl_002_shipment and Tbl_005_Amilut, and {3} only closes the parenthesis.
            If sFiledName = "WaybillNumber" Then

                sSqlShpWaybill = " AND (ISNULL(MisparShtarMitanPnimi, MisparMezaheMitan) ='" & sFiledValue & "')"
                sSqlWaybill1 = " OR (WaybillDigits='" & sFiledValue & "') ) "
                sSqlAmilut1 = "AND (ISNULL(TransportContractDocument_ThirdCargoID, TransportContractDocument_SecondCargoID) ='" & sFiledValue & "')"
            Else
                sSqlShpWaybill = " AND (Tbl_005_Amilut." & sFiledName & "='" & sFiledValue & "') "
                sSqlAmilut1 = " AND (Tbl_005_Amilut." & sFiledName & "='" & sFiledValue & "') "
                sSqlWaybill1 = " ) "
            End If

            ' Placeholders are {0} column, {1} value, {2} the filter for the Amilut part and {3}
            ' the closing fragment. For WaybillNumber and 12-34, the first WHERE ends in
            ' ((WaybillNumber='1234') OR (WaybillDigits='1234') ). Both Amilut SELECTs keep only
            ' shipments with no tbl_002_Shipment row, so a shipment appears from one source only.
            ' Each join takes the lowest LineNumber, giving one row per shipment.
            sSQL1 = "      " & vbCrLf & _
                    "   SELECT   " & vbCrLf & _
                    "   	ShipmentNumber,   " & vbCrLf & _
                    "   	OpenDate,   " & vbCrLf & _
                    "   	WaybillNumber,   " & vbCrLf & _
                    "      ArrivalDate,   " & vbCrLf & _
                    "      Department as Dept ,   " & vbCrLf & _
                    "      SUBSTRING(dbo.udf_EntityName_Various('IM',ImporterCode,ShipmentNumber),1,20) " & _
                    " ImporterName ,   " & vbCrLf & _
                    "   	'(' + destination + ') ' + (SELECT  StationName FROM tbl_Stations WHERE  StationID = destination and" & _
                    " Blocked=1) as Dest,    " & vbCrLf & _
                    "      '(' + portoforigin + ') ' + (SELECT StationName + ' ' + country_name " & _
                    "FROM  tbl_Stations INNER JOIN  Tbl_Country ON tbl_Stations.CountryCodeEdi = Tbl_Country.country_code_edi " & _
                    "WHERE (tbl_Stations.StationID = portoforigin ) AND (tbl_Stations.Blocked =1)) as Origin,   " & vbCrLf & _
                    "   	MasterWaybillNumber as MA ,   " & vbCrLf & _
                    "   	WaybillNumber as HO      " & vbCrLf & _
                    "   FROM tbl_002_shipment WITH(nolock)    " & vbCrLf & _
                    "   WHERE  (Tbl_002_Shipment.Department IN('AI','OI','DU','DC','DR'))    " & vbCrLf & _
                    "   --	and (waybillType<>'MA')    " & vbCrLf & _
                    "   	and (({0}='{1}') {3} " & vbCrLf & _
                    "      " & vbCrLf & _
                    "   UNION    " & vbCrLf & _
                    "      " & vbCrLf & _
                    "   SELECT     " & vbCrLf & _
                    "   	Tbl_005_Amilut.ShipmentNumber,   " & vbCrLf & _
                    "      OpenDate,   " & vbCrLf & _
                    "      (case ISNULL(MisparShtarMitanPnimi,'') when '' then isnull(MisparMizhar,'')+''+ MisparMezaheMitan else  MisparShtarMitanPnimi  end ) as WayBillNumber,   " & vbCrLf & _
                    "   	ArrivalDate,    " & vbCrLf & _
                    "   	CASE Tbl_005_Amilut.SugHovala_102 WHEN '1' THEN 'OI' ELSE 'AI' END as Dept,   " & vbCrLf & _
                    "      SUBSTRING(dbo.udf_EntityName_Various('IM',CustomerCode,Tbl_005_Amilut.ShipmentNumber),1,20) ImporterName ,   " & vbCrLf & _
                    "      '(' + substring(KodNamalPrika,3,3) + ') ' + (SELECT  StationName FROM tbl_Stations WHERE  StationID = substring(KodNamalPrika,3,3) " & _
                    "and  Blocked=1) as Dest,    " & vbCrLf & _
                    "   	'(' + substring(KodNamalTeina,3,3) + ') ' + (SELECT StationName + ' ' + country_name " & _
                    "FROM  tbl_Stations WITH(nolock) INNER JOIN  Tbl_Country with(nolock) ON tbl_Stations.CountryCodeEdi = Tbl_Country.country_code_edi " & _
                    "WHERE (tbl_Stations.StationID = substring(KodNamalTeina,3,3) ) AND (tbl_Stations.Blocked =1)) as origin,   " & vbCrLf & _
                    "      Tbl_005_Amilut.MasterWaybillNumber as MA ,   " & vbCrLf & _
                    "      ISNULL(Tbl_005_Amilut.WaybillNumber, Tbl_005_Amilut.MasterWaybillNumber) as HO     " & vbCrLf & _
                    "   FROM Tbl_005_Amilut WITH(nolock)    " & vbCrLf & _
                    "      INNER JOIN Tbl_005_0102 WITH(nolock)    " & vbCrLf & _
                    "   		on Tbl_005_Amilut.ShipmentNumber=Tbl_005_0102.ShipmentNumber    " & vbCrLf & _
                    "   		AND (Tbl_005_0102.LineNumber = (SELECT  MIN(linenumber) FROM tbl_005_0102 WITH(NOLOCK) WHERE tbl_005_0102.shipmentnumber " & _
                    "= Tbl_005_Amilut.ShipmentNumber))   " & vbCrLf & _
                    "   WHERE  ((SELECT COUNT(ShipmentNumber) FROM Tbl_002_Shipment WHERE ShipmentNumber = Tbl_005_Amilut.ShipmentNumber)=0)    " & vbCrLf & _
                    "   	{2}      " & vbCrLf & _
                    "      " & vbCrLf & _
                    "      " & vbCrLf & _
                    "      " & vbCrLf & _
                    ""
            ' String.Format fills the four placeholders. Any literal brace in the SQL text would
            ' have to be doubled to survive this call.
            sSQL1 = String.Format(sSQL1, sFiledName, sFiledValue, sSqlShpWaybill, sSqlWaybill1)

            ' This third part matches the Amilut part above but joins tbl_005_Consignment and
            ' reads the TransportContractDocument and Loading/UnLoadingLocation columns. The
            ' three-character station code is taken from position 3 of the location ID.
            sSQL2 = "  SELECT Tbl_005_Amilut.ShipmentNumber, OpenDate,   " & vbCrLf & _
                    " (case ISNULL(TransportContractDocument_ThirdCargoID,'') when '' then isnull(TransportContractDocument_ID,'')+''+ TransportContractDocument_SecondCargoID " & vbCrLf & _
                    " else  TransportContractDocument_ThirdCargoID end ) as WayBillNumber,   " & vbCrLf & _
                    " ArrivalDate,CASE Tbl_005_Amilut.SugHovala_102 WHEN '1' THEN 'OI' ELSE 'AI' END as Dept, " & vbCrLf & _
                    " SUBSTRING(dbo.udf_EntityName_Various('IM',CustomerCode,Tbl_005_Amilut.ShipmentNumber),1,20) ImporterName ,   " & vbCrLf & _
                    "  '(' + substring(UnLoadingLocation_ID,3,3) + ') ' + (SELECT  StationName FROM tbl_Stations WHERE  StationID " & _
                    "= substring(UnLoadingLocation_ID,3,3) and  Blocked=1) as Dest,   " & vbCrLf & _
                    "  '(' + substring(LoadingLocation_ID,3,3) + ') ' + (SELECT StationName + ' ' + country_name " & _
                    "FROM  tbl_Stations WITH(nolock) INNER JOIN  Tbl_Country with(nolock) " & vbCrLf & _
                    " ON tbl_Stations.CountryCodeEdi = Tbl_Country.country_code_edi WHERE (tbl_Stations.StationID = substring(LoadingLocation_ID,3,3) )  " & _
                    "AND (tbl_Stations.Blocked =1)) as origin,  " & vbCrLf & _
                    " Tbl_005_Amilut.MasterWaybillNumber as MA ,   ISNULL(Tbl_005_Amilut.WaybillNumber, Tbl_005_Amilut.MasterWaybillNumber) as HO   " & vbCrLf & _
                    " FROM Tbl_005_Amilut WITH(nolock)    INNER JOIN tbl_005_Consignment WITH(nolock) " & vbCrLf & _
                    " on Tbl_005_Amilut.ShipmentNumber=tbl_005_Consignment.ShipmentNumber    " & vbCrLf & _
                    "	AND (tbl_005_Consignment.LineNumber = (SELECT  MIN(linenumber) FROM tbl_005_Consignment WITH(NOLOCK) WHERE tbl_005_Consignment." & _
                    "shipmentnumber = Tbl_005_Amilut.ShipmentNumber))   " & vbCrLf & _
                    " WHERE  ((SELECT COUNT(ShipmentNumber) FROM Tbl_002_Shipment WHERE ShipmentNumber = Tbl_005_Amilut.ShipmentNumber)=0) " & _
                    sSqlAmilut1


            ' UNION removes identical rows across the parts. The single ORDER BY sorts the
            ' combined result, newest OpenDate first.
            sSQLUnion = sSQL1 & " union " & sSQL2 & "  ORDER BY OpenDate DESC"

            BuildSql = sSQLUnion

        Catch ex As Exception
            MsgBox("Error In BuildSql :" & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Function

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so only NewValue is inspected. Unchecking
    ''' does nothing and leaves the preview as it is. The file is taken from SelectedItem, not from
    ''' e.Index, and only .pdf, .tif, .doc and .docx files change the viewer.
    ''' </summary>
    Private Sub FilesCheckedList_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles FilesCheckedList.ItemCheck

        Try

            Dim sFileName As String
            Dim sFileWithPath As String
            Dim sExtension As String

            If e.NewValue = CheckState.Checked Then 'The state has been changed to checked by the user

                sFileName = FilesCheckedList.SelectedItem.ToString
                sFileWithPath = sFilesPath & sFileName
                sExtension = Path.GetExtension(sFileName)

                If sExtension.ToLower = ".pdf" Then

                    PictureBox1.Visible = False
                    PicBoxPanel.Visible = False
                    WinWordControl1.Visible = False
                    btnNextPage.Visible = False
                    btnPrevPage.Visible = False

                    AxAcroPDF1.Visible = True
                    AxAcroPDF1.LoadFile(sFileWithPath)
                    AxAcroPDF1.Show()

                ElseIf sExtension.ToLower = ".tif" Then

                    PictureBox1.Visible = True
                    AxAcroPDF1.Visible = False
                    PicBoxPanel.Visible = True
                    WinWordControl1.Visible = False
                    btnNextPage.Visible = True
                    btnPrevPage.Visible = True

                    PicBoxPanel.ScrollControlIntoView(PictureBox1)
                    PicBoxPanel.AutoScroll = True

                    PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                    PictureBox1.Show()

                    PicBoxPanel.Controls.Add(PictureBox1)
                    PicBoxPanel.PerformLayout()
                    currentPage = 0

                    ' The file shown before is let go.
                    PictureBox1.Image = Nothing
                    ' Bitmap.FromStream needs its stream open for as long as the image is used.
                    ' The old bitmap is therefore disposed and its stream closed before the next
                    ' file opens, and the new stream is kept in the fs field. FileShare.Read still
                    ' lets other readers open the file.
                    If Not srcBmp Is Nothing Then srcBmp.Dispose()
                    If Not fs Is Nothing Then fs.Close()
                    fs = File.Open(sFileWithPath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    srcBmp = Bitmap.FromStream(fs)
                    ' totalPages holds the last zero-based frame index, not the frame count. A
                    ' 3-page TIFF gives 2, and paging starts from frame 0.
                    totalPages = srcBmp.GetFrameCount(FrameDimension.Page) - 1

                    srcBmp.SelectActiveFrame(FrameDimension.Page, currentPage)
                    PictureBox1.Image = srcBmp


                ElseIf sExtension.ToLower = ".doc" OrElse sExtension.ToLower = ".docx" Then

                    PictureBox1.Visible = False
                    PicBoxPanel.Visible = False
                    AxAcroPDF1.Visible = False
                    btnNextPage.Visible = False
                    btnPrevPage.Visible = False

                    ' F_Word is set when a Word document is shown. This handler never clears it.
                    F_Word = True
                    WinWordControl1.Visible = True

                    WinWordControl1.LoadDocument(sFileWithPath)


                End If

            End If


        Catch ex As Exception
            MsgBox("Error in ItemCheck(1) " & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Makes the checkbox column behave like a single choice. Checking a row clears the same column
    ''' in every other row, loads that row's shipment and waybill, refreshes the attachment grid and
    ''' sets which tab pages show. Unchecking clears the fields and loads the attachment grid with
    ''' "-1".
    ''' </summary>
    Private Sub DgView_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgView.CellContentClick

        If e.RowIndex <> -1 AndAlso TypeOf DgView.Rows(e.RowIndex).Cells(e.ColumnIndex) Is DataGridViewCheckBoxCell Then

            Dim checkCell As DataGridViewCheckBoxCell = DirectCast(DgView.Rows(e.RowIndex).Cells(e.ColumnIndex), DataGridViewCheckBoxCell)
            ' A checkbox value is committed only when the cell leaves edit mode. Without
            ' CommitEdit, Value would still hold the state from before the click.
            DgView.CommitEdit(DataGridViewDataErrorContexts.Commit)

            Dim isChecked As Boolean = CBool(checkCell.Value)
            If isChecked Then

                For i As Integer = 0 To DgView.Rows.Count - 1

                    If i <> e.RowIndex Then
                        DgView.Rows(i).Cells(e.ColumnIndex).Value = False
                    End If

                Next i

                ' Column 1 holds the shipment number and column 2 the waybill. Empty or DBNull
                ' cells leave the current text unchanged. GlobalShipNum is kept equal to the
                ' shipment box.
                If Not String.IsNullOrEmpty(fFixDBNull(DgView.Rows(e.RowIndex).Cells(1).Value)) Then

                    ShipmentNumber.Text = fFixDBNull(DgView.Rows(e.RowIndex).Cells(1).Value)
                    If GlobalShipNum <> ShipmentNumber.Text Then
                        GlobalShipNum = ShipmentNumber.Text
                    End If
                    InitAttachmentGrid(ShipmentNumber.Text)

                End If
                If Not String.IsNullOrEmpty(fFixDBNull(DgView.Rows(e.RowIndex).Cells(2).Value)) Then

                    WaybillNumber.Text = fFixDBNull(DgView.Rows(e.RowIndex).Cells(2).Value)

                End If

                ' This is the same UDF_IsFileAmilutOnly test used when saving. Nothing or zero
                ' calls showTabpages(False), and any other count calls showTabpages(True).
                Dim CmdSelect = " SELECT dbo.UDF_IsFileAmilutOnly('" & Replace(ShipmentNumber.Text, "'", "''") & "') as amilutcount"
                Dim scalar = GetScalar(CmdSelect)

                If scalar Is Nothing Or scalar = 0 Then
                    showTabpages(False)
                Else
                    showTabpages(True)
                End If

            Else
                ShipmentNumber.Text = ""
                If GlobalShipNum <> ShipmentNumber.Text Then
                    GlobalShipNum = ShipmentNumber.Text
                End If
                WaybillNumber.Text = ""
                InitAttachmentGrid("-1")
            End If

        End If

    End Sub

    ''' <summary>
    ''' Changes only the cursor and the title suffix, leaving controls enabled. With False it
    ''' appends " Searching...". With True it cuts the title at the first occurrence, so "Files
    ''' Searching..." goes back to "Files". Calling False twice appends the suffix twice.
    ''' </summary>
    Private Sub EnableDisableSearchControls(ByVal i_flag As Boolean)
        Const constSearching As String = " Searching..."

        If i_flag Then
            Me.Cursor = Cursors.Default

            If Me.Text.Contains(constSearching) Then
                Me.Text = Me.Text.Substring(0, Me.Text.IndexOf(constSearching))
            End If
        Else
            Me.Cursor = Cursors.WaitCursor
            Me.Text = Me.Text & constSearching
        End If

    End Sub

    ''' <summary>
    ''' Does the same cursor and title handling as EnableDisableSearchControls and also sets Enabled
    ''' on the search inputs, grids, file list and Word viewer. Call it with False before background
    ''' work and with True when that work ends.
    ''' </summary>
    Private Sub EnableDisableAllControls(ByVal i_flag As Boolean)
        Const constSearching As String = " Searching..."

        If i_flag Then
            Me.Cursor = Cursors.Default

            If Me.Text.Contains(constSearching) Then
                Me.Text = Me.Text.Substring(0, Me.Text.IndexOf(constSearching))
            End If
        Else
            Me.Cursor = Cursors.WaitCursor
            Me.Text = Me.Text & constSearching
        End If

        DocTypeCheckedListCommon.Enabled = i_flag
        DocTypeCheckedListAll.Enabled = i_flag
        DocTypeCheckedListCustom.Enabled = i_flag
        ShipmentNumber.Enabled = i_flag
        WaybillNumber.Enabled = i_flag
        SplitNumFromPage.Enabled = i_flag
        SplitNumToPage.Enabled = i_flag
        btnUploadFiles.Enabled = i_flag
        FilesCheckedList.Enabled = i_flag
        DgViewAttachment.Enabled = i_flag
        FromOpenDateTime.Enabled = i_flag
        ToOpenDateTimePicker.Enabled = i_flag

        cmbWbType.Enabled = i_flag
        txtImporterCode.Enabled = i_flag
        cmbDepartment.Enabled = i_flag
        btnSearch.Enabled = i_flag

        DgView.Enabled = i_flag


        'documents area
        WinWordControl1.Enabled = i_flag

    End Sub

    ''' <summary>
    ''' Checks the search inputs, builds the sp_OutlookAttachmentsFilesQuery call and hands it to
    ''' bgw_SqlSearch through m_dgViewSelect. This handler has no Handles clause here.
    ''' sShipmentNumber defaults to empty.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs, Optional ByVal sShipmentNumber As String = "")
        Dim sSql As String = String.Empty
        Dim sSqlSelect As String

        Try


            ' The range check counts whole days. Anything over 90 days is refused unless an
            ' importer code is entered, and then any range is allowed.
            If DateDiff(DateInterval.Day, FromOpenDateTime.Value, ToOpenDateTimePicker.Value) > 90 AndAlso txtImporterCode.Text = "" Then
                MsgBox("Date diff is limited to maximum 3 months", MsgBoxStyle.Exclamation)
                Exit Sub
            End If


            ' A department must be selected before any query is built.
            If cmbDepartment.SelectedValue = "" Then
                MsgBox("Fill Departmnet")
                cmbDepartment.Focus()
                Exit Sub
            End If


            sSqlSelect = " exec sp_OutlookAttachmentsFilesQuery @FilesTypes='{0}'," & vbCrLf & _
               "@sShipmentNumber ='{1}'," & vbCrLf & _
               "@FromOpenDateTime ='{2}', " & vbCrLf & _
               "@ToOpenDateTimePicker ='{3}'," & vbCrLf & _
               "@txtImporterName ='{4}'," & vbCrLf & _
               "@txtImporterCode ='{5}'," & vbCrLf & _
               "@cmbDepartment ='{6}'," & vbCrLf & _
               "@selectedWbTypeCode ='{7}'"


            If sSql.Equals("MA") Then
                sSql = String.Format(sSqlSelect, "Regular", Replace(sShipmentNumber, "'", "''"), ToDateDB(FromOpenDateTime.Value.ToShortDateString), ToDateDB(ToOpenDateTimePicker.Value.ToShortDateString), _
                                     Replace(txtImporterName.Text, "'", "''"), cmbDepartment.SelectedValue, cmbWbType.Items(cmbWbType.SelectedIndex).ToString)
            ElseIf cmbDepartment.SelectedValue = "AM" Then
                ' Department AM sends FilesTypes Amilut, and every other department sends All.
                ' Dates go through ToDateDB from the short date string, so the time of day is
                ' dropped.
                sSql = String.Format(sSqlSelect, "Amilut", Replace(sShipmentNumber, "'", "''"), ToDateDB(FromOpenDateTime.Value.ToShortDateString), ToDateDB(ToOpenDateTimePicker.Value.ToShortDateString), _
                                     Replace(txtImporterName.Text, "'", "''"), Replace(txtImporterCode.Text, "'", "''"), cmbDepartment.SelectedValue, cmbWbType.Items(cmbWbType.SelectedIndex).ToString)
            Else
                sSql = String.Format(sSqlSelect, "All", Replace(sShipmentNumber, "'", "''"), ToDateDB(FromOpenDateTime.Value.ToShortDateString), ToDateDB(ToOpenDateTimePicker.Value.ToShortDateString), _
                                     Replace(txtImporterName.Text, "'", "''"), Replace(txtImporterCode.Text, "'", "''"), cmbDepartment.SelectedValue, cmbWbType.Items(cmbWbType.SelectedIndex).ToString)
            End If

            ' The query text is stored in the field before the worker starts, so it is set by the
            ' time RunWorkerAsync runs.
            m_dgViewSelect = sSql


            ' All controls are disabled here. IsBusy prevents a second run while one search is in
            ' progress.
            EnableDisableAllControls(False)
            If Not bgw_SqlSearch.IsBusy Then
                bgw_SqlSearch.RunWorkerAsync()
            End If

        Catch ex As Exception
            MsgBox("Error In Search :" & ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' KeyDown fires before the pressed key changes the text, so it reads the value as it was
    ''' before the keystroke. Text holding "-(" is split on dashes, and the last piece, without
    ''' parentheses, becomes the importer name. For example, 55-(Name) gives Name. A name that
    ''' itself contains a dash keeps only the part after the last dash.
    ''' </summary>
    Private Sub txtImporterCode_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtImporterCode.KeyDown
        Dim sImporterParts() As String

        If txtImporterCode.Text.IndexOf("-(") > -1 Then

            sImporterParts = txtImporterCode.Text.Split("-")

            If sImporterParts.Length > 0 Then
                txtImporterName.Text = sImporterParts(sImporterParts.Length - 1).Replace(")", "").Replace("(", "")
            Else
                txtImporterName.Text = ""
            End If
        Else
            txtImporterName.Text = ""
        End If

    End Sub
End Class
