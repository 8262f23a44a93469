' Supports a document-attachment form: it looks up users, customers and departments with SQL
' scalar queries, runs shipment searches and single-shipment loads on background workers, and
' picks a default "print with" entry from the shipment and the checked document type. Each
' background worker's DoWork fills a form-level DataTable from a form-level SQL string, and its
' RunWorkerCompleted handler then binds or reads that table on the UI thread. Loading a shipment
' writes ShipmentNumber.Text, which raises TextChanged and so runs PrintWithAction. The doc-type
' tab control is rebuilt from a fixed set of pages, depending on whether a shipment counts as an
' Amilut file or which department is chosen.
Imports System.Net
Imports System.DBNull
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Runtime.InteropServices
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When F_Word is set, the embedded word control is closed and released first, and then stray
    ''' WINWORD processes are killed. Any exception is swallowed so that the form always finishes
    ''' closing.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If (F_Word) Then
                WinWordControl1.CloseControl()
                WinWordControl1.Dispose()
                WinWordControl1 = Nothing
                Dim arProc() As Process = System.Diagnostics.Process.GetProcessesByName("WINWORD")
                Dim nowTime As DateTime
                Dim ProcStartTime As DateTime
                ' The start time of this application is the lower bound. A WINWORD process that
                ' was already running before this program started is left alone.
                nowTime = System.Diagnostics.Process.GetCurrentProcess.StartTime

                For i As Integer = 0 To arProc.Count - 1
                    ProcStartTime = arProc(i).StartTime
                    ' Only processes that started between this program's start and now are killed.
                    ' For example, if this app started at 09:00, a WINWORD started at 08:55
                    ' survives and one started at 09:10 is killed.
                    If ProcStartTime >= nowTime AndAlso ProcStartTime <= Now Then
                        arProc(i).Kill()
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function GetUserID(ByVal sUserName As String) As String
        Try
            ' Single quotes in the user name are doubled so the name stays inside the SQL string
            ' literal, so O'Neil becomes O''Neil.
            Dim sSql As String = "SELECT UserId  FROM  dbo.tbl_Admin_Users WITH (nolock) WHERE  (UserName = '" & Replace(sUserName, "'", "''") & "')"
            GetUserID = GetScalar(sSql)
            Return GetUserID
        Catch ex As Exception
            ' Any query failure gives an empty string, so callers test for "" rather than
            ' catching.
            GetUserID = ""
            Return GetUserID
        End Try
    End Function

    Private Function GetUserDepartment(ByVal sUserId As String) As String
        Try
            Dim nUserId As Long
            ' A non-numeric id returns "" before any SQL is built, because the id goes into the
            ' query unquoted.
            If Not Long.TryParse(sUserId, nUserId) Then Return ""
            ' Only the row flagged as the user's default department is read.
            Dim sSql As String = "SELECT Department FROM dbo.tbl_Admin_Users_Department WHERE  (UserId = " & _
                sUserId & ") AND (DefaultDepartment = 'Y')"
            GetUserDepartment = GetScalar(sSql)
            Return GetUserDepartment
        Catch ex As Exception
            GetUserDepartment = ""
            Return GetUserDepartment
        End Try
    End Function

#Region "Search Functions"
    ''' <summary>
    ''' Runs on a worker thread. It only fills m_dgViewDt and touches no controls, and an empty
    ''' select string leaves the previous table in place.
    ''' </summary>
    Private Sub bgw_SqlSearch_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_SqlSearch.DoWork

        If String.IsNullOrEmpty(m_dgViewSelect) = False Then
            Dim dBUtil As New DBUtil()
            m_dgViewDt = dBUtil.OpenDataTable(m_dgViewSelect, False, "")
        End If

    End Sub
    Private Sub bgw_SqlSearch_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_SqlSearch.RunWorkerCompleted
        ' Controls are re-enabled before the error check, so the form becomes usable again even
        ' when the search failed.
        EnableDisableAllControls(True)
        ' A failed query is shown, and the grid keeps what it held.
        If Not e.Error Is Nothing Then
            MsgBox("Error In Search :" & e.Error.Message, MsgBoxStyle.Critical)
            Exit Sub
        End If
        ' The unbound checkbox column is added only once, so repeated searches do not stack extra
        ' "Select" columns.
        If (Not DgView.Columns.Contains("chk")) Then
            Dim ch2 As New DataGridViewCheckBoxColumn
            ch2.HeaderText = "Select"
            ch2.Name = "chk"
            ch2.Width = 45
            DgView.Columns.Add(ch2)
        End If
        DgView.DataSource = m_dgViewDt
        DgView.AllowUserToAddRows = False
        ' Known column names get fixed widths, and every column except the checkbox is read-only.
        ' Every column, known or not, is made non-sortable.
        For i As Integer = 0 To DgView.Columns.Count - 1
            Select Case DgView.Columns(i).Name.ToLower
                Case "chk"
                    DgView.Columns(i).Width = 45
                Case "shpno"
                    DgView.Columns(i).Width = 60
                    DgView.Columns(i).ReadOnly = True
                Case "awb"
                    DgView.Columns(i).Width = 95
                    DgView.Columns(i).ReadOnly = True
                Case "dep"
                    DgView.Columns(i).Width = 55
                    DgView.Columns(i).ReadOnly = True
                Case "importer"
                    DgView.Columns(i).Width = 170
                    DgView.Columns(i).ReadOnly = True
                Case "origin"
                    DgView.Columns(i).Width = 45
                    DgView.Columns(i).ReadOnly = True
                Case "supplier"
                    DgView.Columns(i).Width = 175
                    DgView.Columns(i).ReadOnly = True
                Case "wbtype"
                    DgView.Columns(i).Width = 50
                    DgView.Columns(i).ReadOnly = True

            End Select
            DgView.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        DgView.EnableHeadersVisualStyles = False

    End Sub

    ''' <summary>
    ''' Worker-thread half of a shipment look-up: it fills m_shipmentDt from m_shipmentSql, and the
    ''' completed handler reads the result.
    ''' </summary>
    Private Sub bgw_Open_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgw_Open.DoWork
        If String.IsNullOrEmpty(m_shipmentSql) = False Then
            Dim dBUtil As New DBUtil()
            m_shipmentDt = dBUtil.OpenDataTable(m_shipmentSql, False, "")
        End If
    End Sub
    Private Sub bgw_Open_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgw_Open.RunWorkerCompleted
        ' A failed query is shown, not the table of the look-up before.
        If Not e.Error Is Nothing Then
            MsgBox(m_sFieldName + " :" + m_sFieldValue + " " + e.Error.Message, MsgBoxStyle.Critical)
            Exit Sub
        End If
        Dim dt = m_shipmentDt
        If dt.Rows.Count = 0 Then
            MessageBox.Show(m_sFieldName + " :" + m_sFieldValue + " Not Exsist")
        ElseIf Not IsNothing(dt) AndAlso dt.Rows.Count > 0 Then
            ' Assigning ShipmentNumber.Text raises TextChanged, which runs PrintWithAction before
            ' the attachment grid is loaded.
            If String.IsNullOrEmpty(fFixDBNull(dt.Rows(0)("ShipmentNumber"))) = False Then
                ShipmentNumber.Text = fFixDBNull(dt.Rows(0)("ShipmentNumber"))
                If (Not GlobalShipNum = ShipmentNumber.Text) Then
                    GlobalShipNum = ShipmentNumber.Text
                End If
                InitAttachmentGrid(ShipmentNumber.Text)
            End If
            If (String.IsNullOrEmpty(fFixDBNull(dt.Rows(0)("WaybillNumber"))) = False) Then
                WaybillNumber.Text = fFixDBNull(dt.Rows(0)("WaybillNumber"))
            End If
            Dim sAmilutFilesCount As String = Nothing
            Dim sSql = " SELECT dbo.UDF_IsFileAmilutOnly(" & ShipmentNumber.Text & ") as amilutcount"
            Dim nShipmentNumber As Long
            ' The count query runs only when the shipment number parses as a Long. Otherwise
            ' sAmilutFilesCount stays Nothing and the general tabs are shown.
            If Long.TryParse(ShipmentNumber.Text, nShipmentNumber) Then
                sAmilutFilesCount = GetScalar(sSql)
            End If
            ' Nothing or a count of 0 shows the two general doc-type tabs. Any other count shows
            ' only the single Amilut tab.
            If sAmilutFilesCount Is Nothing Or sAmilutFilesCount = 0 Then
                showTabpages(False)
            Else
                showTabpages(True)
            End If

        End If
    End Sub
#End Region

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Delegates to the three-argument overload with an empty string as the last argument.
        btnSearch_Click(sender, e, "")
    End Sub

#Region "GENERAL"
    Private Function GetSelectedPrintWithValue() As String
        Try
            GetSelectedPrintWithValue = String.Empty
            GetSelectedPrintWithValue = cmb_printWith.SelectedValue
            ' A selected value of "0" is turned into the literal text NULL. Any other value is
            ' passed through unchanged.
            GetSelectedPrintWithValue = IIf(GetSelectedPrintWithValue.Equals("0"), "NULL", GetSelectedPrintWithValue)
        Catch ex As Exception
            ' On failure the caller gets an error message string instead of an exception, so the
            ' result is not always a selection value.
            GetSelectedPrintWithValue = "Failoure during GetSelectedPrintWithValue - " & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Turns a database value into text. DBNull becomes "", and any other value is converted to
    ''' String.
    ''' </summary>
    Public Shared Function fFixDBNull(ByVal sData1 As Object) As String
        If Not IsDBNull(sData1) Then
            fFixDBNull = sData1
        Else
            fFixDBNull = ""
        End If
        Return fFixDBNull
    End Function

    Private Function GetDescription() As String
        GetDescription = String.Empty
        Try
            ' The configured AttachmentDescription is the subject. When it is missing or empty, a
            ' fixed default text is used instead.
            Dim strSubject As String = System.Configuration.ConfigurationSettings.AppSettings("AttachmentDescription")
            If String.IsNullOrEmpty(strSubject) Then
                strSubject = "Outlook attachment"
            End If
            Dim HostName As String
            Dim ipAddress As String
            Dim MachineName As String
            HostName = Dns.GetHostName()
            ' Only the first address the host name resolves to is reported.
            ipAddress = Dns.Resolve(HostName).AddressList(0).ToString()
            MachineName = Environment.UserName
            GetDescription = String.Format("{0}. From {1} at workstation {2} ({3})", strSubject, MachineName, HostName, ipAddress)
            ' Apostrophes are replaced with spaces so the description can be embedded in a quoted
            ' SQL literal.
            GetDescription = GetDescription.Replace("'", " ")
        Catch ex As Exception
            ' Any failure in name resolution or formatting falls back to the plain default
            ' description.
            GetDescription = "Outlook attachment"
        End Try
        Return GetDescription
    End Function

    Private Sub lblDocType_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDocType.DoubleClick
        Dim version As String = String.Empty
        Dim m_Description As String = String.Empty
        Dim asm As Reflection.Assembly = Nothing
        Dim attrType As Type = Nothing
        Dim asmAttr As Reflection.AssemblyDescriptionAttribute = Nothing
        Try

            asm = Reflection.Assembly.GetExecutingAssembly
            version = asm.GetName.Version.ToString()
            attrType = GetType(Reflection.AssemblyDescriptionAttribute)
            ' The description line stays empty when the assembly has no AssemblyDescription
            ' attribute. A lookup error is ignored, and the version known so far is still shown.
            If Attribute.IsDefined(Reflection.Assembly.GetExecutingAssembly, attrType) Then

                asmAttr = CType(Attribute.GetCustomAttribute(asm, attrType), Reflection.AssemblyDescriptionAttribute)
                m_Description = asmAttr.Description
            End If
        Catch ex As Exception
        Finally
            asm = Nothing
            attrType = Nothing
            asmAttr = Nothing
        End Try
        Dim ToTxt As String
        ToTxt = String.Format(" Current Version: {1}{0} Description: {2}{0}", vbNewLine, version, m_Description)

        MessageBox.Show(ToTxt, "Version Info", MessageBoxButtons.OK)
    End Sub

    Private Sub txt_reference_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_reference.KeyPress

        ' Typed characters are dropped once the text already holds more than 50 characters.
        If txt_reference.Text.Length > 50 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when all three hold: the shipment resolves to a customer, the key function
    ''' returns a non-empty code for that customer, and the current sDocType appears in table 699.
    ''' Every other path returns the initial False.
    ''' </summary>
    Public Function CheckMandetoryReferenceTerms() As Boolean

        CheckMandetoryReferenceTerms = False
        Dim sshipNum = ShipmentNumber.Text
        Dim sDocTypeValue = sDocType
        'Start CheckMandetoryReferenceTerms()
        Dim sdbdocCode As String
        Dim sCustomerFromShipmentNumber As String = GetCustomerFromShipmentNumber(sshipNum)
        If Not String.IsNullOrEmpty(sCustomerFromShipmentNumber) Then
            ' The customer code is quoted with its single quotes doubled, and the second argument
            ' to the function is fixed at 1.
            sdbdocCode = GetScalar(String.Format("SELECT dbo.udf_AsistKey(2305605, '{0}',{1})", Replace(sCustomerFromShipmentNumber, "'", "''"), 1))
            If sdbdocCode.Length > 0 Then
                If Not GetScalar(String.Format("SELECT count(1) from tbl_AssistTablesValues_new  where TableID='699' AND AssistTableValueID='{0}'", Replace(sDocTypeValue, "'", "''"))) = "0" Then
                    Return True
                End If
            End If
        End If
        'End CheckMandetoryReferenceTerms()   
    End Function


    ''' <summary>
    ''' Looks in Tbl_002_Shipment first and falls back to Tbl_005_Amilut when that gives "". A
    ''' non-numeric shipment number or any error returns an empty string.
    ''' </summary>
    Private Function GetCustomerFromShipmentNumber(ByVal moduleId As String) As String
        GetCustomerFromShipmentNumber = ""
        Try
            Dim nModuleId As Long
            If Not Long.TryParse(moduleId, nModuleId) Then Return String.Empty
            Dim sSql As String = String.Format("select ImporterCode,DEPARTMENT  from Tbl_002_Shipment where Tbl_002_Shipment.ShipmentNumber={0}", moduleId)
            GetCustomerFromShipmentNumber = (GetScalar(sSql))
            If GetCustomerFromShipmentNumber = "" Then
                ' In the fallback query, SugHovala_102 '1' maps to OI, '4' maps to AI, and
                ' anything else maps to NULL.
                sSql = String.Format("select CustomerCode,case when SugHovala_102='1' then 'OI' when SugHovala_102='4' then 'AI' else NULL end as DEPARTMENT  from Tbl_005_Amilut where Tbl_005_Amilut.ShipmentNumber={0}", moduleId)
                GetCustomerFromShipmentNumber = (GetScalar(sSql))
            End If
            Return GetCustomerFromShipmentNumber
        Catch ex As Exception
            GetCustomerFromShipmentNumber = String.Empty
            Return GetCustomerFromShipmentNumber
        End Try
    End Function

    ''' <summary>
    ''' Uses the same two-table fallback and the same OI/AI mapping as
    ''' GetCustomerFromShipmentNumber, but reads only the department.
    ''' </summary>
    Private Function GetDepartmentFromShipmentNumber(ByVal moduleId As String) As String
        GetDepartmentFromShipmentNumber = ""
        Try
            Dim nModuleId As Long
            If Not Long.TryParse(moduleId, nModuleId) Then Return String.Empty
            Dim sSql As String = String.Format("select DEPARTMENT  from Tbl_002_Shipment where Tbl_002_Shipment.ShipmentNumber={0}", moduleId)
            GetDepartmentFromShipmentNumber = (GetScalar(sSql))
            If GetDepartmentFromShipmentNumber = "" Then
                sSql = String.Format("select case when SugHovala_102='1' then 'OI' when SugHovala_102='4' then 'AI' else NULL end as DEPARTMENT  from Tbl_005_Amilut where Tbl_005_Amilut.ShipmentNumber={0}", moduleId)
                GetDepartmentFromShipmentNumber = (GetScalar(sSql))
            End If
            Return GetDepartmentFromShipmentNumber
        Catch ex As Exception
            GetDepartmentFromShipmentNumber = String.Empty
            Return GetDepartmentFromShipmentNumber
        End Try
    End Function

#End Region

    Private Sub ShipmentNumber_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShipmentNumber.TextChanged
        PrintWithAction()

    End Sub
    ''' <summary>
    ''' Chooses the default "print with" entry for the current shipment, customer, department and
    ''' checked document type. It exits without changing the combo when any of these inputs is
    ''' missing.
    ''' </summary>
    Private Sub PrintWithAction()
        Dim sDocTypeCode As String = String.Empty
        Dim sCustomerCode As String = String.Empty
        Dim sDepartment As String = String.Empty
        Dim sDefaultPrintWithCode As String
        Dim sTranslateField As String
        Dim sSql As String

        If ShipmentNumber.Text = String.Empty Then
            Exit Sub
        Else
            ' Shipment numbers shorter than five characters are ignored, so typing "1234" does
            ' nothing and the fifth character triggers the lookup.
            If ShipmentNumber.Text.Length < 5 Then
                Exit Sub
            End If
        End If

        ' The doc type comes from the list on the visible tab, and only when its selected item is
        ' also checked. The Common and All lists use table 699, while the other tab uses table
        ' 5000126.
        If tcDocType.SelectedTab.Text = "Common" Then
            If DocTypeCheckedListCommon.SelectedIndex > -1 Then
                If DocTypeCheckedListCommon.GetItemChecked(DocTypeCheckedListCommon.SelectedIndex) = True Then
                    sDocTypeCode = GetDocTypeCode(DocTypeCheckedListCommon.SelectedItem, 699)
                End If
            End If
        ElseIf tcDocType.SelectedTab.Text = "All" Then
            If DocTypeCheckedListAll.SelectedIndex > -1 Then
                If DocTypeCheckedListAll.GetItemChecked(DocTypeCheckedListAll.SelectedIndex) = True Then
                    sDocTypeCode = GetDocTypeCode(DocTypeCheckedListAll.SelectedItem, 699)
                End If
            End If
        Else
            If DocTypeCheckedListCustom.SelectedIndex > -1 Then
                If DocTypeCheckedListCustom.GetItemChecked(DocTypeCheckedListCustom.SelectedIndex) = True Then
                    sDocTypeCode = GetDocTypeCode(DocTypeCheckedListCustom.SelectedItem, 5000126)
                End If
            End If
        End If
        If sDocTypeCode = String.Empty Then Exit Sub

        sCustomerCode = GetCustomerFromShipmentNumber(ShipmentNumber.Text)
        If sCustomerCode = String.Empty Then Exit Sub

        sDepartment = GetDepartmentFromShipmentNumber(ShipmentNumber.Text)

        sTranslateField = "2345689"

        ' Picks the first active row for this customer and doc type whose FieldName4 is either
        ' null or equal to the department. A null department row therefore matches any department.
        sSql = String.Format(" select top 1 FieldName3 from tbl_AssistTablesValues_new where tableID={0} and FieldName1='{1}' and FieldName2='{2}' and (FieldName4 is null or FieldName4='{3}') and Activate=1 ", _
                                 sTranslateField, _
                                 Replace(sCustomerCode, "'", "''"), _
                                 Replace(sDocTypeCode, "'", "''"), _
                                   Replace(sDepartment, "'", "''"))
        sDefaultPrintWithCode = GetScalar(sSql)
        If Not sDefaultPrintWithCode = String.Empty Then
            ' The combo is reset to its first entry before matching, so an unknown code leaves the
            ' first entry selected.
            cmb_printWith.SelectedIndex = 0
            For Each item In cmb_printWith.Items
                ' Combo items are read late-bound by their AssistTableValueID field, and the loop
                ' stops at the first match.
                If item.item("AssistTableValueID") = sDefaultPrintWithCode Then
                    cmb_printWith.SelectedValue = sDefaultPrintWithCode
                    Exit For
                End If
            Next
        Else
            cmb_printWith.SelectedIndex = 0
        End If

    End Sub

    Private Sub DocTypeCheckedListCommon_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocTypeCheckedListCommon.SelectedIndexChanged
        PrintWithAction()
    End Sub

    Private Sub DocTypeCheckedListAll_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocTypeCheckedListAll.SelectedIndexChanged
        PrintWithAction()
    End Sub

    Private Sub DocTypeCheckedListCustom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocTypeCheckedListCustom.SelectedIndexChanged
        PrintWithAction()
    End Sub

    ''' <summary>
    ''' Switching tabs clears every check in the list on the newly shown tab, so a doc type checked
    ''' on another tab is not carried over.
    ''' </summary>
    Private Sub tcDocType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcDocType.SelectedIndexChanged
        Dim iIndex As Integer
        Dim iIndexComm As Integer
        Dim iIndexCustom As Integer
        If tcDocType.SelectedIndex >= 0 Then
            If tcDocType.SelectedTab.Text = "All" Then
                ' CheckedIndices is copied into an ArrayList first, because unchecking an item
                ' changes that collection while it is being enumerated.
                For Each iIndex In New Collections.ArrayList(DocTypeCheckedListAll.CheckedIndices)
                    DocTypeCheckedListAll.SetItemCheckState(iIndex, CheckState.Unchecked)
                Next
            ElseIf tcDocType.SelectedTab.Text = "Common" Then
                For Each iIndexComm In New Collections.ArrayList(DocTypeCheckedListCommon.CheckedIndices)
                    DocTypeCheckedListCommon.SetItemCheckState(iIndexComm, CheckState.Unchecked)
                Next
            Else
                For Each iIndexCustom In New Collections.ArrayList(DocTypeCheckedListCustom.CheckedIndices)
                    DocTypeCheckedListCustom.SetItemCheckState(iIndexCustom, CheckState.Unchecked)
                Next
            End If

        End If

    End Sub

    Private Sub cmbDepartment_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDepartment.SelectedIndexChanged
        ' Department index 1 shows the single Amilut tab. Every other index, including -1 for no
        ' selection, shows the two general tabs.
        If cmbDepartment.SelectedIndex = 1 Then
            showTabpages(True)
        Else
            showTabpages(False)
        End If
    End Sub
    Private Sub showTabpages(ByVal isAmilut As Boolean)
        ' The pages are copied before removal because removing from TabPages while enumerating it
        ' would change the collection being looped over.
        For Each tab As TabPage In New Collections.ArrayList(tcDocType.TabPages)
            tcDocType.TabPages.Remove(tab)
        Next
        If isAmilut Then
            ' TabPage3 on its own and the pair TabPage1 and TabPage2 are never shown together.
            ' Each call rebuilds the tab control from scratch at fixed positions.
            tcDocType.TabPages.Insert(0, TabPage3)
        Else
            tcDocType.TabPages.Insert(0, TabPage1)
            tcDocType.TabPages.Insert(1, TabPage2)
        End If


    End Sub

End Class
