' Lists the file attachments of the shipment in ShipmentNumber, and opens or deletes them from the
' attachment grid. It also fills the document-type, importer and department pickers when the form
' starts, and keeps each document-type list to a single checked entry. Whichever list was last
' clicked or checked writes the chosen type code into sDocType. Pressing Enter in the shipment or
' waybill box runs PrintWithAction, builds a query into m_shipmentSql and starts the bgw_Open
' background worker. Both grids get a gradient on their column headers, and a shared helper counts
' running processes by name.
Imports System.IO
Imports AxAcroPDFLib
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging
Imports System.Configuration
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the attachment grid for one file number. Returns an empty string on success, or the
    ''' message of the first exception; after an exception the grid may be only partly set up.
    ''' </summary>
    Private Function InitAttachmentGrid(ByVal sFileNumber As String) As String
        Dim dt As System.Data.DataTable
        Dim errMsg As String = ""
        Try

            ' The columns come back as DateAdded (SQL Server style 103, dd/mm/yyyy), LineNumber,
            ' FileName and DocType, which is translated through udf_AsistValue with table 699. The
            ' click handler finds LineNumber and DocType by their offset from FileName, so this
            ' column order must be kept. Apostrophes in the file number are doubled, and both FILE
            ' and MASTER attachments are returned.
            Dim sSql As String = "SELECT  convert(varchar, DateAdded, 103) as DateAdded, LineNumber,FileName, dbo.udf_AsistValue(699, DocType, 1) AS DocType" + _
                                         vbCrLf + _
                "FROM         tbl_027_ModuleAttachments WITH (nolock)" + _
                          vbCrLf + _
               "WHERE     (ModuleID = '" & Replace(sFileNumber, "'", "''") & "') AND (ModuleType IN('FILE', 'MASTER'))"

            dt = clsUtils.OpenDataTable(sSql, False, "")

            'ADD TO FORMAT DGVIEW COLUMNS DELETE "IMAGE" 
            ' Added before the rows are bound, so that Mono gives its rows image cells too.
            If Not DgViewAttachment.Columns.Contains("delete") Then
                ' The Contains check means repeated calls, such as the reload after a delete, add
                ' the delete column only once.
                Dim img As New DataGridViewImageColumn

                ' A missing icon file throws here. The catch turns that into the returned message
                ' and skips the binding and column formatting below.
                Dim myImage As Image = Image.FromFile(System.AppDomain.CurrentDomain.BaseDirectory & "RecycleIcon.gif")
                img.HeaderText = "Delete"
                img.Name = "delete"
                img.Width = 45
                img.Image = myImage

                DgViewAttachment.Columns.Add(img)

            End If
            ' Rebinding replaces every row, so the link cells below have to be rebuilt on every
            ' call.
            DgViewAttachment.DataSource = dt

            With Me.DgViewAttachment
                .AllowUserToAddRows = False
                ' The FileName column is matched by name, ignoring case. Each row's text cell is
                ' swapped for a link cell, because the click handler decides that a click means
                ' "open" by checking for this cell type.
                For j As Integer = 0 To DgViewAttachment.Columns.Count - 1
                    If DgViewAttachment.Columns(j).Name.ToLower = "filename" Then
                        For i As Integer = 0 To DgViewAttachment.Rows.Count - 1
                            Dim DGLinkcell As New DataGridViewLinkCell
                            DGLinkcell.ActiveLinkColor = Color.Blue
                            DGLinkcell.LinkBehavior = LinkBehavior.AlwaysUnderline

                            DgViewAttachment.Rows(i).Cells(j) = DGLinkcell
                        Next i
                    End If
                Next j

                ' Every column, the delete column included, becomes read-only and unsortable.
                ' LineNumber is only hidden, so the click handler can still read its value.
                For i As Integer = 0 To Me.DgViewAttachment.Columns.Count - 1
                    Select Case DgViewAttachment.Columns(i).Name.ToLower
                        Case "dateadded"
                            DgViewAttachment.Columns(i).Width = 72
                        Case "linenumber"
                            DgViewAttachment.Columns(i).Visible = False
                        Case "doctype"
                            DgViewAttachment.Columns(i).Width = 60
                    End Select

                    DgViewAttachment.Columns(i).ReadOnly = True
                    DgViewAttachment.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable

                Next
            End With

        Catch ex As Exception
            errMsg = ex.Message
        End Try
        Return errMsg
    End Function

    Private Sub DgViewAttachment_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DgViewAttachment.CellContentClick
        Dim result As MsgBoxResult
        Dim errmsg As String
        Dim sFileName As String = ""
        Dim myVBfunc As New VBFunctions

        ' Clicks on the column header row (RowIndex -1) are ignored.
        If e.RowIndex <> -1 Then
            If TypeOf DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex) Is System.Windows.Forms.DataGridViewLinkCell Then
                ' Nothing opens unless a file number is entered and the clicked file name is not
                ' empty.
                If ShipmentNumber.Text <> "" AndAlso DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> "" Then
                    ' The cell to the right of FileName holds DocType. A "Manifest" row is fetched
                    ' as MASTER and any other row as FILE, and the cell to the left of FileName
                    ' supplies LineNumber.
                    If DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex + 1).Value = "Manifest" Then
                        sFileName = myVBfunc.GetAttachmentFromDB("MASTER", ShipmentNumber.Text, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                    Else
                        sFileName = myVBfunc.GetAttachmentFromDB("FILE", ShipmentNumber.Text, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)

                    End If
                    ' An empty path from GetAttachmentFromDB counts as "not found". Otherwise
                    ' Process.Start opens the path with the application associated with its file
                    ' type.
                    If sFileName <> "" Then
                        System.Diagnostics.Process.Start(sFileName)
                    Else
                        MsgBox("File Not Exsits", vbExclamation)
                    End If
                End If

            End If

            ' Image cells exist only in the delete column. A cell can match at most one of the two
            ' type checks, so one click never both opens and deletes.
            If TypeOf DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex) Is System.Windows.Forms.DataGridViewImageCell Then
                If ShipmentNumber.Text <> "" Then
                    result = MsgBox("Delete Attachment?", vbYesNo)

                    ' MsgBoxResult.Yes.ToString() gives "Yes", so this test passes only when the
                    ' user answers Yes.
                    If result.ToString().ToLower = "yes" Then

                        If e.ColumnIndex = 0 Then
                            ' The offsets assume the delete column is either first or right after
                            ' the four query columns. When it is first, +2 is LineNumber, +3 is
                            ' FileName and +4 DocType. Otherwise -3, -2 and -1 reach the same cells.
                            ' A Manifest row is deleted as MASTER, as it is opened.
                            errmsg = myVBfunc.DeleteAttachment(IIf(DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex + 4).Value = "Manifest", "MASTER", "FILE"), ShipmentNumber.Text, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex + 2).Value, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex + 3).Value)
                        Else
                            errmsg = myVBfunc.DeleteAttachment(IIf(DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex - 1).Value = "Manifest", "MASTER", "FILE"), ShipmentNumber.Text, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex - 3).Value, DgViewAttachment.Rows(e.RowIndex).Cells(e.ColumnIndex - 2).Value)
                        End If

                        ' The success message appears only after the grid is reloaded from the
                        ' database. The error result of that reload is not checked here.
                        If errmsg <> "" Then
                            MsgBox(errmsg)
                        Else
                            InitAttachmentGrid(ShipmentNumber.Text)
                            MsgBox("Delete File Success")
                        End If


                    End If
                End If
            End If

        End If

    End Sub

    Private Sub DgView_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles _
                DgView.CellPainting, DgViewAttachment.CellPainting
        ' RowIndex -1 selects the column header cells of both grids. Data cells keep the default
        ' painting.
        If e.RowIndex = -1 Then

            ' Initialize the brush.
            Dim headerBrush As Brush = New _
                System.Drawing.Drawing2D.LinearGradientBrush(e.CellBounds, _
            Color.White, Color.LightSteelBlue, 90.0F)

            ' Draw the background of the header cell.
            e.Graphics.FillRectangle(headerBrush, e.CellBounds)

            ' Free the resources used by the brush.
            headerBrush.Dispose()

            ' Continue with the default processing.
            e.PaintContent(e.CellBounds)

            ' Handled = True stops the grid's own header painting, which would otherwise draw over
            ' the gradient.
            e.Handled = True
        End If
    End Sub
    Public Shared Function ProcCount(ByVal sFileName As String _
       , Optional ByVal sAppParam As String = "") As Integer
        ' Takes the file name for a process (the extension is optional) and counts how _
        ' many instances of that file are currently running.
        ' This can be used to determine if only one instance of a particular application is _
        ' running and whether or not to start another instance. 
        ' If you do not supply any data for sAppParam then all instances of that process _
        ' are counted. 
        ' If you do specify something for sAppParam then only instances where the title _
        ' bar begins with sAppParam are counted. 
        ' For example if one app is running as MyApp.exe Test.dat and another as  _
        ' MyApp.exe Cust.dat then ProcCount ("MyApp.exe","Test.dat") returns 1 whereas _
        ' ProcCount("MyApp.exe") returns 2.
        ' If no instances are running then 0 is returned.
        Dim myProcesses() As System.Diagnostics.Process
        ' GetProcessesByName matches bare process names, so "MyApp.exe" is reduced to "MyApp"
        ' before the lookup.
        sFileName = System.IO.Path.GetFileNameWithoutExtension(sFileName)
        myProcesses = System.Diagnostics.Process.GetProcessesByName(sFileName)
        Dim proc As System.Diagnostics.Process
        ProcCount = 0
        If myProcesses.Length > 0 Then
            For Each proc In myProcesses
                ' Each process found by name is counted only if its main window title passes the
                ' prefix test in EqualsAppParam.
                If EqualsAppParam(proc, sAppParam) Then
                    ProcCount = ProcCount + 1
                End If
            Next
        End If
    End Function
    Private Shared Function EqualsAppParam(ByVal instance As System.Diagnostics.Process, ByVal sAppParam As String) As Boolean
        ' Nothing or an empty prefix accepts every process, which gives the count of all
        ' instances.
        If IsNothing(sAppParam) = True OrElse sAppParam = "" Then Return True
        ' Mid cuts the title to the prefix length. A title shorter than the prefix comes back
        ' shorter, so it can never be equal and is not counted.
        If Mid(instance.MainWindowTitle, 1, Len(sAppParam)) = sAppParam Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Swaps day and month and keeps only the last two year digits. An input in dd/MM/yyyy form
    ''' comes out as MM/dd/yy, and a string of any other shape gives characters from those same
    ''' positions.
    ''' </summary>
    Function ToDateDB(ByVal asDate As String) As String
        'Overload -> to know when be the array is dd/MM/yyyy
        ToDateDB = Mid(asDate, 4, 2) & "/" & Mid(asDate, 1, 2) & "/" & Strings.Right(asDate, 2)
    End Function

    ''' <summary>
    ''' All of the setup is inside one Try. A failure at any step skips every later step, and its
    ''' error is shown.
    ''' </summary>
    Public Sub InitContronl()
        Dim Sql As String
        Dim dt As DataTable
        Dim icon As System.Drawing.Image
        Try
            Me.BackColor = Color.FromArgb(215, 228, 242)
            DgViewAttachment.BackgroundColor = Color.FromArgb(185, 209, 234)
            DgView.BackgroundColor = Color.FromArgb(185, 209, 234)
            Panel1.BackColor = Color.FromArgb(185, 209, 234)
            Panel2.BackColor = Color.FromArgb(215, 228, 242)
            SplitContainer1.BackColor = Color.Red
            SplitContainer1.BorderStyle = BorderStyle.FixedSingle
            SplitContainer1.Panel1.BackColor = Color.FromArgb(215, 228, 242)
            SplitContainer1.Panel2.BackColor = Color.FromArgb(215, 228, 242)

            ' Both document viewers start hidden.
            AxAcroPDF1.Visible = False
            WinWordControl1.Visible = False
            icon = System.Drawing.Image.FromFile(System.AppDomain.CurrentDomain.BaseDirectory & "ImgNextPage.jpg")
            btnNextPage.Image = icon
            btnNextPage.Visible = False

            icon = System.Drawing.Image.FromFile(System.AppDomain.CurrentDomain.BaseDirectory & "ImgPrevPage.jpg")
            btnPrevPage.Image = icon
            btnPrevPage.Visible = False

            ' The title gets "   server(database)" appended, or nothing when RetCurrentDB cannot
            ' parse the connection string.
            Me.Text = Me.Text & RetCurrentDB()

            ' Reads the active document types of assist table 699. Their codes are looked up again
            ' through GetDocTypeCode with the same 699 when an entry is clicked or checked.
            Sql = "SELECT   AssistTableValueID as DocCode, FieldName1 as DocName, FieldName7 as IsCommon" + _
               vbCrLf + _
               "FROM  tbl_AssistTablesValues_new WITH (nolock)" + _
               vbCrLf + _
               "WHERE   (TableID = 699) AND (Activate = 1) ORDER BY FieldName2"

            dt = clsUtils.OpenDataTable(Sql, False, "")


            Dim dvDt As DataView

            dvDt = dt.DefaultView
            ' DataView.ToTable re-sorts by DocName, which replaces the FieldName2 order of the
            ' query.
            dvDt.Sort = "DocName asc"

            dt = dvDt.ToTable
            Dim resultsDocCommon() As System.Data.DataRow


            DocTypeCheckedListCommon.SelectionMode = SelectionMode.One
            DocTypeCheckedListCommon.CheckOnClick = True

            DocTypeCheckedListAll.SelectionMode = SelectionMode.One
            DocTypeCheckedListAll.CheckOnClick = True


            ' The "All" list gets every type. The "Common" list gets only rows with IsCommon 'Y',
            ' and Select keeps the sorted row order, so both lists are alphabetical.
            For i As Integer = 0 To dt.Rows.Count - 1
                Me.DocTypeCheckedListAll.Items.Insert(i, dt.Rows(i).Item("DocName"))
            Next


            resultsDocCommon = dt.Select("IsCommon = 'Y'")

            For i As Integer = 0 To resultsDocCommon.Length - 1
                Me.DocTypeCheckedListCommon.Items.Insert(i, resultsDocCommon(i).Item("DocName"))
            Next

            'CUSTOMER DOC TYPE
            Sql = "exec sp_GetTableFromAssistByTableID @TableID='5000126'"
            ' Customer document types come from table 5000126, the same ID the Custom list
            ' handlers pass to GetDocTypeCode.
            dt = clsUtils.OpenDataTable(Sql, False, "")

            dvDt = dt.DefaultView
            dvDt.Sort = "FieldName1 asc"

            dt = dvDt.ToTable


            For i As Integer = 0 To dt.Rows.Count - 1
                Me.DocTypeCheckedListCustom.Items.Insert(i, dt.Rows(i).Item("FieldName1"))
            Next

            DocTypeCheckedListCustom.SelectionMode = SelectionMode.One
            DocTypeCheckedListCustom.CheckOnClick = True

            'Default from date
            FromOpenDateTime.Value = Date.Today.AddDays(-7)
            FromOpenDateTime.Format = DateTimePickerFormat.Custom
            FromOpenDateTime.CustomFormat = "dd/MM/yyyy"

            'Default to date
            ToOpenDateTimePicker.Value = Date.Today
            ToOpenDateTimePicker.Format = DateTimePickerFormat.Custom
            ToOpenDateTimePicker.CustomFormat = "dd/MM/yyyy"

            'TO IMPORTER
            ''------------------
            txtImporterCode.AutoCompleteSource = AutoCompleteSource.AllSystemSources
            ' Only the last AutoCompleteSource assignment takes effect, so suggestions come from
            ' the custom collection built below.
            txtImporterCode.AutoCompleteMode = AutoCompleteMode.SuggestAppend
            txtImporterCode.AutoCompleteSource = AutoCompleteSource.CustomSource

            Dim ImporterAutoCompleteCollection As New AutoCompleteStringCollection()

            Sql = "SELECT     Tbl_001_IM.EntityID, Tbl_001_Entities.EntityName" & vbCrLf & _
             "FROM   Tbl_001_IM WITH (nolock) INNER JOIN" & vbCrLf & _
             " Tbl_001_Entities WITH (nolock) ON Tbl_001_IM.EntityID = Tbl_001_Entities.EntityId"

            dt = clsUtils.OpenDataTable(Sql, False, "")

            For i As Integer = 0 To dt.Rows.Count - 1
                ' Each suggestion has the form "EntityName -(EntityID)", one per importer row
                ' joined to its entity.
                ImporterAutoCompleteCollection.Add(dt.Rows(i).Item("EntityName") & " -(" + dt.Rows(i).Item("EntityID") + ")")
            Next

            txtImporterCode.AutoCompleteCustomSource = ImporterAutoCompleteCollection

            ' FROM DEPARTMENT
            '----------------

            Sql = "SELECT   AssistTableValueID as DepCode, FieldName1 as DepName" + _
                  vbCrLf + _
                  "FROM  tbl_AssistTablesValues_new WITH (nolock)" + _
                  vbCrLf + _
                  "WHERE   (TableID = 615) AND (Activate = 1) AND (FieldName4 = 'scan') ORDER BY FieldName1"

            ' Departments come from assist table 615, limited to active rows with FieldName4 =
            ' 'scan'.
            dt = clsUtils.OpenDataTable(Sql, False, "")

            cmbDepartment.DataSource = dt
            cmbDepartment.DisplayMember = "DepName"
            cmbDepartment.ValueMember = "DepCode"

            cmbDepartment.AutoCompleteSource = AutoCompleteSource.AllSystemSources
            cmbDepartment.AutoCompleteMode = AutoCompleteMode.Suggest
            cmbDepartment.AutoCompleteSource = AutoCompleteSource.ListItems


            Dim DEP_AutoCompleteCollection As New AutoCompleteStringCollection()
            For i As Integer = 0 To dt.Rows.Count - 1
                DEP_AutoCompleteCollection.Add(dt.Rows(i).Item("DepName"))
            Next

            cmbDepartment.AutoCompleteCustomSource = DEP_AutoCompleteCollection
            ' DropDownList stops typing, so only the listed departments can be chosen.
            cmbDepartment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList

            ' The user's department is preselected when GetUserDepartment returns a code for
            ' UserID.
            If GetUserDepartment(UserID) <> "" Then
                cmbDepartment.SelectedValue = GetUserDepartment(UserID)
            End If


            SplitNumToPage.Maximum = 1000
        Catch ex As Exception
            MsgBox("Error In InitContronl :" & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Function RetCurrentDB() As String
        Try
            Dim Catlen, DSLen As Integer
            Dim currentDB As String
            Dim DS As String
            Dim ConnString As String
            ConnString = ConfigurationManager.AppSettings("ConnectionString")
            ' Takes the text between "initial catalog=" (16 characters) and the next ';', and does
            ' the same after "data source=" (12 characters). For "data source=S1;initial
            ' catalog=D1;" the result is "   S1(D1)". If a value has no ';' after it, InStr
            ' returns 0, the length passed to Mid is negative, Mid throws, and the Catch returns
            ' "".
            Catlen = InStr(ConnString, "initial catalog=", vbTextCompare) + 16
            DSLen = InStr(Catlen, ConnString, ";", vbTextCompare)
            currentDB = Mid(ConnString, Catlen, DSLen - Catlen)

            Catlen = InStr(ConnString, "data source=", vbTextCompare) + 12
            DSLen = InStr(Catlen, ConnString, ";", vbTextCompare)
            DS = Mid(ConnString, Catlen, DSLen - Catlen)
            RetCurrentDB = "   " & DS & "(" & currentDB & ")"
        Catch ex As Exception
            RetCurrentDB = ""
        End Try
    End Function

    ''' <summary>
    ''' Looks up a short name for a type code through udf_AsistValue with flag 3. Apostrophes in the
    ''' code are doubled, and any failure or empty result gives "".
    ''' </summary>
    Private Function GetDocTypeDesc(ByVal sDocType As String, ByVal assistID As String) As String

        Dim Sql As String
        Dim rSql As String = ""
        Try

            Sql = "SELECT dbo.udf_AsistValue(" + assistID + ",'" & Replace(sDocType, "'", "''") & "',3) as DocShortName "
            rSql = fFixDBNull(GetScalar(Sql))
        Catch ex As Exception
            rSql = ""
        End Try
        Return rSql
    End Function

    ''' <summary>
    ''' The reverse of GetDocTypeDesc: udf_AsistKey maps a displayed name to its code in the given
    ''' assist table. Any failure gives "", which the list handlers then store in sDocType.
    ''' </summary>
    Private Function GetDocTypeCode(ByVal sDocName As String, ByVal assistid As String) As String
        Dim Sql As String
        Dim rSql As String = ""
        Try
            Sql = "SELECT dbo.udf_AsistKey(" + assistid + ",'" & Replace(sDocName, "'", "''") & "',1) as DocCode "
            rSql = fFixDBNull(GetScalar(Sql))
        Catch ex As Exception
            rSql = ""
        End Try
        Return rSql
    End Function

    ''' <summary>
    ''' Steps back one frame and stops at frame 0. srcBmp must hold an image before the page
    ''' buttons are shown. InitContronl starts them hidden.
    ''' </summary>
    Private Sub btnPrevPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        If currentPage > 0 Then
            currentPage -= 1
            ' SelectActiveFrame with FrameDimension.Page switches the visible page of a multi-page
            ' image in place.
            srcBmp.SelectActiveFrame(FrameDimension.Page, currentPage)
            PictureBox1.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Refresh is needed because the PictureBox keeps the same Bitmap object and only its active
    ''' frame changed.
    ''' </summary>
    Private Sub btnNextPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        If currentPage < totalPages Then
            currentPage += 1
            ' This moves to the next frame of the same Bitmap, as btnPrevPage_Click does in the
            ' other direction.
            srcBmp.SelectActiveFrame(FrameDimension.Page, currentPage)
            PictureBox1.Refresh()

        End If
    End Sub


    Private Sub btnNextPage_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNextPage.MouseHover
        ' The tooltip text is set again on each hover, so no setup elsewhere is needed.
        ToolTip1.SetToolTip(btnNextPage, "Next Page")
    End Sub

    Private Sub btnPrevPage_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevPage.MouseHover
        ToolTip1.SetToolTip(btnPrevPage, "Previous Page")
    End Sub

    Public Function GetScalar(ByVal lSsql As String) As String

        Try
            ' ExecuteScalar's Object result is converted to String on return, inside the Try. A
            ' database error or a failed conversion both come back as "".
            Return SqlHelper.ExecuteScalar(clsUtils.getDSN(""), CommandType.Text, lSsql)
        Catch ex As Exception
            Return ""
        End Try

    End Function

    Private Sub DocTypeCheckedListCommon_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles DocTypeCheckedListCommon.ItemCheck
        Try
            ' Only a change to Checked matters. The SetItemChecked calls below raise ItemCheck
            ' again with NewValue Unchecked, so the handler does not loop.
            If e.NewValue = CheckState.Checked Then


                ' Reads SelectedItem, which the list's single-selection mode and CheckOnClick keep
                ' on the entry being checked. If nothing is selected, ToString throws and the
                ' Catch skips both the code lookup and the unchecking.
                sDocType = GetDocTypeCode(DocTypeCheckedListCommon.SelectedItem.ToString(), 699)

                ' Unchecks every other entry, so at most one document type stays checked in this
                ' list.
                For i As Integer = 0 To DocTypeCheckedListCommon.Items.Count - 1
                    If i <> e.Index Then
                        DocTypeCheckedListCommon.SetItemChecked(i, False)
                    End If
                Next

            End If

        Catch ex As Exception
        End Try


    End Sub

    Private Sub DocTypeCheckedListAll_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles DocTypeCheckedListAll.ItemCheck
        Try
            If e.NewValue = CheckState.Checked Then


                ' Same single-check rule as the Common list, using assist table 699.
                sDocType = GetDocTypeCode(DocTypeCheckedListAll.SelectedItem.ToString(), 699)

                For i As Integer = 0 To DocTypeCheckedListAll.Items.Count - 1
                    If i <> e.Index Then
                        DocTypeCheckedListAll.SetItemChecked(i, False)
                    End If
                Next

            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub DocTypeCheckedListCustom_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles DocTypeCheckedListCustom.ItemCheck
        Try
            If e.NewValue = CheckState.Checked Then


                ' Custom types are resolved against table 5000126, not 699.
                sDocType = GetDocTypeCode(DocTypeCheckedListCustom.SelectedItem.ToString(), 5000126)

                For i As Integer = 0 To DocTypeCheckedListCustom.Items.Count - 1
                    If i <> e.Index Then
                        DocTypeCheckedListCustom.SetItemChecked(i, False)
                    End If
                Next

            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub DocTypeCheckedListCommon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocTypeCheckedListCommon.Click
        Dim clickedItem As String
        Dim clickedItemIndex As Integer
        Dim itemIndex As Integer

        Try
            ' SelectedIndex -1 means the click hit no entry. In that case sDocType is cleared, so
            ' a click on empty space drops the chosen type.
            clickedItemIndex = DocTypeCheckedListCommon.SelectedIndex
            If clickedItemIndex > -1 Then
                clickedItem = DocTypeCheckedListCommon.Items.Item(clickedItemIndex).ToString
                ' IndexOf returns the first entry with equal text. With duplicate names it can
                ' point to an earlier entry than the one clicked.
                itemIndex = DocTypeCheckedListCommon.Items.IndexOf(clickedItem)
                sDocType = GetDocTypeCode(clickedItem, 699)
                ' When the clicked entry is already checked, CheckOnClick is turned off, so
                ' further clicks leave that check as it is. Clicking an unchecked entry turns
                ' CheckOnClick back on.
                If DocTypeCheckedListCommon.GetItemChecked(itemIndex) = True Then
                    DocTypeCheckedListCommon.CheckOnClick = False
                Else
                    DocTypeCheckedListCommon.CheckOnClick = True
                End If
            Else
                sDocType = ""
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub DocTypeCheckedListAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocTypeCheckedListAll.Click
        Dim clickedItem As String
        Dim clickedItemIndex As Integer
        Dim itemIndex As Integer

        Try
            clickedItemIndex = DocTypeCheckedListAll.SelectedIndex
            If clickedItemIndex > -1 Then
                clickedItem = DocTypeCheckedListAll.Items.Item(clickedItemIndex).ToString
                ' Same lookup and CheckOnClick switching as the Common list click handler.
                itemIndex = DocTypeCheckedListAll.Items.IndexOf(clickedItem)
                sDocType = GetDocTypeCode(clickedItem, 699)
                If DocTypeCheckedListAll.GetItemChecked(itemIndex) = True Then
                    DocTypeCheckedListAll.CheckOnClick = False
                Else
                    DocTypeCheckedListAll.CheckOnClick = True
                End If
            Else
                sDocType = ""
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub DocTypeCheckedListCustom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocTypeCheckedListCustom.Click
        Dim clickedItem As String
        Dim clickedItemIndex As Integer
        Dim itemIndex As Integer

        Try
            clickedItemIndex = DocTypeCheckedListCustom.SelectedIndex
            If clickedItemIndex > -1 Then
                clickedItem = DocTypeCheckedListCustom.Items.Item(clickedItemIndex).ToString
                ' The text is resolved through table 5000126 to match this list's source.
                itemIndex = DocTypeCheckedListCustom.Items.IndexOf(clickedItem)
                sDocType = GetDocTypeCode(clickedItem, 5000126)
                If DocTypeCheckedListCustom.GetItemChecked(itemIndex) = True Then
                    DocTypeCheckedListCustom.CheckOnClick = False
                Else
                    DocTypeCheckedListCustom.CheckOnClick = True
                End If
            Else
                sDocType = ""
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub FilesCheckedList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilesCheckedList.Click
        Dim clickedItem As String
        Dim clickedItemIndex As Integer
        Dim itemIndex As Integer

        Try
            clickedItemIndex = FilesCheckedList.SelectedIndex
            If clickedItemIndex > -1 Then
                clickedItem = FilesCheckedList.Items.Item(clickedItemIndex).ToString
                itemIndex = FilesCheckedList.Items.IndexOf(clickedItem)
                ' Same CheckOnClick switching as the document-type lists, but no type code is
                ' looked up.
                If FilesCheckedList.GetItemChecked(itemIndex) = True Then
                    FilesCheckedList.CheckOnClick = False
                Else
                    FilesCheckedList.CheckOnClick = True
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtFileAWB_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles ShipmentNumber.KeyPress, WaybillNumber.KeyPress
        Dim errmsg As String = ""

        Try

            ' Only Enter (carriage return) acts. Other keys pass through to the text box
            ' unchanged.
            If e.KeyChar = ControlChars.Cr Then

                ' PrintWithAction runs before the new number is loaded.
                PrintWithAction()
                errmsg = Init_txtFileAWB(sender, e)
                If errmsg <> "" Then
                    MsgBox(errmsg, MsgBoxStyle.Critical)
                    Exit Sub
                End If

            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Function Init_txtFileAWB(ByVal sender As Object, ByVal e As System.EventArgs) As String

        Dim errMsg As String = ""

        Try
            ' The sender's control name decides the query in BuildSql, and a sender that is not a
            ' TextBox throws into the Catch.
            m_sFieldName = CType(sender, TextBox).Name
            m_sFieldValue = CType(sender, TextBox).Text

            ' An empty box does nothing and returns "".
            If Not String.IsNullOrEmpty(m_sFieldValue) Then


                ' Only a shipment number has to be numeric. A bad one clears the box and returns
                ' focus to it before the message is shown.
                If m_sFieldName = "ShipmentNumber" AndAlso Not IsNumeric(m_sFieldValue) Then
                    CType(sender, TextBox).Text = ""
                    CType(sender, TextBox).Focus()
                    errMsg = "Invalid File Number"
                    Return errMsg
                End If

                Dim shipmentSql As String = BuildSql(m_sFieldName, m_sFieldValue)
                ' The query is kept in a field, because RunWorkerAsync is called with no argument.
                m_shipmentSql = shipmentSql

                ' If the worker is still busy, the new query replaces m_shipmentSql but no new run
                ' is started.
                If Not bgw_Open.IsBusy Then
                    bgw_Open.RunWorkerAsync()
                End If
            End If
        Catch ex As Exception
            errMsg = ex.Message
        End Try
        Return errMsg

    End Function


End Class
