Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports OutlookAttachment.TEFramework
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.Text

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order matters in this handler. Any RAR archive is extracted into sFilesPath before the
    ''' folder is read for the file list. Any exception not caught further in ends the load at the
    ''' outer catch with a message box, so the later steps are skipped.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sFiles() As String
        Dim oVBFunctions As New VBFunctions
        Dim i As Integer
        Dim FilesCount As Integer = 0
        Dim strCurrentUser As String

        Try

            Me.InitWbTypeList()

            Try

                ' The Windows user name is read through the WScript.Shell COM object by expanding
                ' %username%. It is then turned into the form's UserID and UserDep.
                Dim oShell As Object
                oShell = CreateObject("WScript.Shell")
                strCurrentUser = oShell.ExpandEnvironmentStrings("%username%")

                Me.UserID = GetUserID(strCurrentUser)
                Me.UserDep = GetUserDepartment(Me.UserID)
                ' An empty lookup result falls back to the fixed ID "58", and so does any
                ' exception in this inner block. UserDep was already read with the empty ID before
                ' the fallback is applied.
                If Me.UserID = "" Then
                    Me.UserID = "58"
                End If

            Catch ex As Exception
                Me.UserID = "58"
            End Try

            ' This first pass only handles .rar files. UnRAR extracts each archive into the same
            ' folder and then removes the archive.
            sFiles = System.IO.Directory.GetFiles(Me.sFilesPath)

            For i = 0 To sFiles.Length - 1
                If System.IO.Path.GetExtension(sFiles(i)).ToLower = ".rar" Then
                    UnRAR(Me.sFilesPath, sFiles(i))
                End If


            Next

            ' InitContronl fills the doc-type lists, date pickers, importer and department inputs
            ' before the file list is built.
            InitContronl()

            ' The folder is read again so that files extracted from archives are seen. Each file
            ' whose lowered extension is found in sFileExtension is listed, and every other file
            ' is deleted from disk.
            sFiles = System.IO.Directory.GetFiles(Me.sFilesPath)

            For i = 0 To sFiles.Length - 1
                If Me.sFileExtension.Contains(System.IO.Path.GetExtension(sFiles(i)).ToLower) Then
                    ' Spaces are removed from the file name on disk, so "a b.pdf" becomes
                    ' "ab.pdf". If that target name already exists, Move throws and the outer
                    ' catch ends the load.
                    If System.IO.Path.GetFileName(sFiles(i)).IndexOf(" ") > -1 Then
                        System.IO.File.Move(sFiles(i), sFiles(i).Replace(" ", ""))
                    End If
                    ' The list shows the name without spaces, matching the renamed file. Because
                    ' it is inserted at FilesCount, the list keeps the order in which GetFiles
                    ' returned the kept files.
                    Me.FilesCheckedList.Items.Insert(FilesCount, System.IO.Path.GetFileName(sFiles(i).Replace(" ", "")))
                    FilesCount += 1
                Else
                    System.IO.File.Delete(sFiles(i))
                End If
            Next

            InitPrintWithCombo()
            ' When ShipmentNumber already holds text at this point, a search for it runs as part
            ' of the load.
            If Not String.IsNullOrEmpty(ShipmentNumber.Text) Then
                btnSearch_Click(sender, e, ShipmentNumber.Text)

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub InitPrintWithCombo()
        ' The first row of the table is the blank entry with value "0". If GetPrintWithDt failed,
        ' the DataSource becomes Nothing and the combo stays empty.
        cmb_printWith.DataSource = GetPrintWithDt()
        cmb_printWith.DisplayMember = "FieldName1"
        cmb_printWith.ValueMember = "AssistTableValueID"

    End Sub

    Private Function GetPrintWithDt() As DataTable
        Dim oDB As DBUtil = Nothing
        Dim sStr As String = String.Empty
        Dim oDt As DataTable = Nothing
        Dim oRow As DataRow = Nothing

        Try
            ' The text has no placeholders, so Format returns it unchanged. TableID is compared as
            ' the quoted text '9008'.
            sStr = String.Format("      
   SELECT                                                                          
   	AssistTableValueID,                                                            
   	FieldName1                                                                     
   FROM tbl_AssistTablesValues_new                                                 
   WHERE 1=1                                                                       
   AND TableID = '9008'                                                            
   
", "")


            oDB = New DBUtil
            oDt = oDB.OpenDataTable(sStr, False, "")

            ' A blank row with AssistTableValueID "0" is inserted at index 0, so the combo starts
            ' on an empty choice. btnUploadFiles_Click treats SelectedValue 0 as no print-with
            ' setting.
            oRow = oDt.NewRow()


            oRow("AssistTableValueID") = "0"
            oRow("FieldName1") = "   "
            oDt.Rows.InsertAt(oRow, 0)

        Catch ex As Exception
            ' Any failure, in the query or in adding the row, returns Nothing rather than a partly
            ' built table.
            oDt = Nothing
        Finally
            oDB = Nothing
            oRow = Nothing
        End Try

        Return oDt
    End Function

    Private Sub InitWbTypeList()
        Me.cmbWbType.Items.Clear()
        Me.cmbWbType.Items.Add("All")
        Me.cmbWbType.Items.Add("HO")
        Me.cmbWbType.Items.Add("MA")
        Me.cmbWbType.Items.Add("DI")
        ' Index 0 selects "All", the first of the four fixed entries.
        Me.cmbWbType.SelectedIndex = 0
        Me.cmbWbType.SelectedValue = "All"
    End Sub

    Private Function UnRAR(ByVal WorkingDirectory As String, ByVal filepath As String)

        Dim oKey As Microsoft.Win32.RegistryKey
        Dim Answer As Object
        Try
            ' Find our Unraring command
            oKey = Registry.ClassesRoot.OpenSubKey("WinRAR\Shell\Open\Command")
            Answer = oKey.GetValue("")

            Dim WinRAR As String = Answer.ToString
            ' Substring drops the first character and the last six. For a value such as
            ' "C:\Tools\WinRAR.exe" "%1", with each part in quotes, this leaves
            ' C:\Tools\WinRAR.exe.
            WinRAR = WinRAR.Substring(1, WinRAR.Length - 7)
            oKey.Close()

            ' Unrar the download into its folder
            Dim Options As String = " X  """ + filepath + """  """ + WorkingDirectory + """"

            ' The archive path and the target folder are each wrapped in quotes, so paths with
            ' spaces stay single arguments.
            Dim myProcess As New System.Diagnostics.ProcessStartInfo
            myProcess.UseShellExecute = False
            myProcess.FileName = WinRAR
            myProcess.Arguments = Options
            myProcess.WindowStyle = ProcessWindowStyle.Hidden
            myProcess.WorkingDirectory = WorkingDirectory & "\"

            Dim uproc As New Process
            uproc.StartInfo = myProcess
            uproc.Start()

            ' WaitForExit blocks the load until the extractor finishes. This makes the extracted
            ' files present before the folder is read again, and only then is the archive killed.
            uproc.WaitForExit()
            ' Delete the RAR file now that we are done
            Kill(filepath)

        Catch ev As Exception
            MsgBox("Error UnRAR File :" & filepath & " " & ev.Message)
        End Try
    End Function
    Private Sub btnUploadFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUploadFiles.Click

        Dim i As Integer
        Dim FilesCount As Integer = 0
        Dim FilesNames As String = ""
        Dim FileName As String = ""
        Dim UnionFileNames As String = String.Empty
        Dim UnionErrorCode As String = String.Empty
        Dim msg As String = String.Empty
        Dim dlgRes As DialogResult

        Try
            ' The doc-type list checked depends on the selected tab's text. Any tab other than
            ' "Common" or "All" is handled as the custom list. In each branch, both arms of the
            ' sDocType test require at least one checked item, so a doc type set only by a click
            ' without a check is refused.
            If Me.tcDocType.SelectedTab.Text = "Common" Then

                If Me.sDocType = "" Then
                    If Me.DocTypeCheckedListCommon.CheckedIndices.Count = 0 Then
                        MsgBox("Please Choose Doc Type", MsgBoxStyle.Critical)
                        Me.DocTypeCheckedListCommon.Focus()
                        Exit Sub
                    End If
                Else
                    If Me.DocTypeCheckedListCommon.CheckedIndices.Count = 0 Then
                        MsgBox("Please Choose Doc Type", MsgBoxStyle.Critical)
                        Me.DocTypeCheckedListCommon.Focus()
                        Exit Sub
                    End If
                End If

            ElseIf Me.tcDocType.SelectedTab.Text = "All" Then
                If Me.sDocType = "" Then
                    If Me.DocTypeCheckedListAll.CheckedIndices.Count = 0 Then
                        MsgBox("Please Choose Doc Type", MsgBoxStyle.Critical)
                        Me.DocTypeCheckedListAll.Focus()
                        Exit Sub
                    End If
                Else
                    If Me.DocTypeCheckedListAll.CheckedIndices.Count = 0 Then
                        MsgBox("Please Choose Doc Type", MsgBoxStyle.Critical)
                        Me.DocTypeCheckedListAll.Focus()
                        Exit Sub
                    End If
                End If
            Else

                If Me.sDocType = "" Then
                    If Me.DocTypeCheckedListCustom.CheckedIndices.Count = 0 Then
                        MsgBox("Please Choose Doc Type", MsgBoxStyle.Critical)
                        Me.DocTypeCheckedListCustom.Focus()
                        Exit Sub
                    End If
                Else
                    If Me.DocTypeCheckedListCustom.CheckedIndices.Count = 0 Then
                        MsgBox("Please Choose Doc Type", MsgBoxStyle.Critical)
                        Me.DocTypeCheckedListCustom.Focus()
                        Exit Sub
                    End If
                End If
            End If

            If String.IsNullOrEmpty(Me.ShipmentNumber.Text) Then
                MsgBox("Please Fill File Number", MsgBoxStyle.Critical)
                Me.ShipmentNumber.Focus()
                Exit Sub
            End If


            ' Each checked file becomes a full path, sFilesPath followed by the list name, so
            ' sFilesPath must end with a separator. The paths are joined with "$$$", which
            ' UnionFiles and the single-file branch below both depend on.
            For i = 0 To Me.FilesCheckedList.Items.Count - 1
                If Me.FilesCheckedList.GetItemCheckState(i) = CheckState.Checked Then
                    FilesCount += 1
                    If FilesNames <> "" Then
                        FilesNames += "$$$"
                    End If
                    FilesNames += Me.sFilesPath & Me.FilesCheckedList.Items(i)
                End If
            Next

            ' When CheckMandetoryReferenceTerms returns True, an empty reference stops the upload
            ' before any file is processed.
            If CheckMandetoryReferenceTerms() AndAlso String.IsNullOrEmpty(txt_reference.Text) Then
                MsgBox(String.Format("{1}Reference Number{1} is mandatory for {1}COA{1} documents {0} in Cydetia shipments ", vbNewLine, Chr(34)), MsgBoxStyle.Critical)
                txt_reference.Focus()
                Exit Sub

            End If

            If FilesCount > 0 Then

                ' The confirmation is asked only when more than one file is checked and a
                ' print-with entry other than the blank "0" row is chosen. No and Cancel both stop
                ' the upload.
                If FilesCount > 1 And Me.cmb_printWith.SelectedValue <> 0 Then
                    Dim sPrintWithText As String = cmb_printWith.Text
                    msg = String.Format("You are going to upload multiple files with {2}Print With{2} setting set to {2}{0}{2}.{1} Do you want to proceed?", sPrintWithText, vbNewLine, Chr(34))
                    dlgRes = MessageBox.Show(msg, "Upload Attachment", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)


                    If dlgRes <> DialogResult.Yes Then
                        Exit Sub
                    End If

                End If

                ' The embedded Word control is closed and reactivated before any .doc path is
                ' used. The ".doc" test alone also matches ".docx" names.
                If FilesNames.IndexOf(".doc") > -1 OrElse FilesNames.IndexOf(".docx") > -1 Then
                    Me.WinWordControl1.CloseControl()
                    Me.WinWordControl1.PreActivate()
                End If

                ' Splitting on a single "$" gives more than one part whenever "$$$" joined two or
                ' more paths. A single path that contains "$" also takes this branch.
                If FilesNames.Split("$"c).Length > 1 Then

                    ' The test runs on the whole joined string, so one .tif or .doc among the
                    ' checked files blocks the union.
                    If FilesNames.IndexOf(".tif") > -1 OrElse FilesNames.IndexOf(".doc") > -1 OrElse FilesNames.IndexOf(".docx") > -1 Then
                        MsgBox("Can't Union .tif /.doc files", MsgBoxStyle.Information)
                        Exit Sub
                    End If

                    ' Page splitting works on one file only, so split values on both pickers are
                    ' refused when several files are checked.
                    If Convert.ToInt32(Me.SplitNumFromPage.Value) <> 0 AndAlso Convert.ToInt32(Me.SplitNumToPage.Value) <> 0 Then
                        MsgBox("You Can Select Only One File To Split.", MsgBoxStyle.Information)
                        Exit Sub
                    End If

                    ' A successful union leaves a merged file named ShipmentNumber_DocType.pdf,
                    ' which is then saved as a single attachment. For example, file 1234 with doc
                    ' type 7 gives 1234_7.pdf.
                    UnionErrorCode = UnionFiles(FilesNames, Me.ShipmentNumber.Text, Me.sDocType)
                    If UnionErrorCode = "" Then
                        UnionFileNames = Me.ShipmentNumber.Text & "_" & Me.sDocType & ".pdf"

                        UnionErrorCode = SaveFileToAttachment(Me.ShipmentNumber.Text, Me.sDocType, UnionFileNames, GetReferenceDbValue(), "", Me.GetSelectedPrintWithValue)

                        If UnionErrorCode = "" Then
                            InitAttachmentGrid(Me.ShipmentNumber.Text)
                            MsgBox("Upload Files Success")
                            ' sDocType is cleared before unchecking. Copying CheckedIndices into
                            ' an ArrayList lets the loop uncheck items without walking the
                            ' collection it changes. Each uncheck raises ItemCheck with Unchecked,
                            ' which the handlers ignore.
                            Me.sDocType = ""

                            'Uncheck Checked Items
                            If Me.tcDocType.SelectedTab.Text = "Common" Then
                                For Each oRes In New Collections.ArrayList(DocTypeCheckedListCommon.CheckedIndices)
                                    DocTypeCheckedListCommon.SetItemCheckState(oRes, CheckState.Unchecked)
                                Next
                            ElseIf Me.tcDocType.SelectedTab.Text = "All" Then
                                For Each oRes In New Collections.ArrayList(DocTypeCheckedListAll.CheckedIndices)
                                    DocTypeCheckedListAll.SetItemCheckState(oRes, CheckState.Unchecked)
                                Next
                            Else
                                For Each oRes In New Collections.ArrayList(DocTypeCheckedListCustom.CheckedIndices)
                                    DocTypeCheckedListCustom.SetItemCheckState(oRes, CheckState.Unchecked)
                                Next
                            End If

                        Else
                            MsgBox("Error Upload Files :" & UnionErrorCode, MsgBoxStyle.Critical)
                        End If

                    Else
                        MsgBox("Error return from UnionFiles :" & UnionErrorCode, MsgBoxStyle.Critical)
                    End If
                Else

                    'Split Mode
                    If Convert.ToInt32(Me.SplitNumFromPage.Value) <> 0 OrElse Convert.ToInt32(Me.SplitNumToPage.Value) <> 0 Then
                        ' For example, From 3 and To 0 asks for the To page, and From 0 and To 5
                        ' asks for the From page. From 8 and To 5 is refused as a reversed range.
                        If Convert.ToInt32(Me.SplitNumFromPage.Value) <> 0 AndAlso Convert.ToInt32(Me.SplitNumToPage.Value) = 0 Then
                            MsgBox("Fill Split To Page", MsgBoxStyle.Exclamation)
                            Me.SplitNumToPage.Focus()
                            Exit Sub
                        ElseIf Convert.ToInt32(Me.SplitNumFromPage.Value) = 0 AndAlso Convert.ToInt32(Me.SplitNumToPage.Value) <> 0 Then
                            MsgBox("Fill Split From Page", MsgBoxStyle.Exclamation)
                            Me.SplitNumFromPage.Focus()
                            Exit Sub
                        ElseIf Convert.ToInt32(Me.SplitNumFromPage.Value) > Convert.ToInt32(Me.SplitNumToPage.Value) Then
                            MsgBox("Split From Page must be smaller then To page", MsgBoxStyle.Exclamation)
                            Me.SplitNumFromPage.Focus()
                            Exit Sub
                        ElseIf Convert.ToInt32(Me.SplitNumToPage.Value) < Convert.ToInt32(Me.SplitNumFromPage.Value) Then
                            MsgBox("Split To Page must be bigger then From page", MsgBoxStyle.Exclamation)
                            Me.SplitNumFromPage.Focus()
                            Exit Sub
                        ElseIf Convert.ToInt32(Me.SplitNumFromPage.Value) <> 0 AndAlso Convert.ToInt32(Me.SplitNumToPage.Value) <> 0 Then
                            If FilesNames.IndexOf(".tif") > -1 OrElse FilesNames.IndexOf(".doc") > -1 OrElse FilesNames.IndexOf(".docx") > -1 Then
                                MsgBox("Can't Split .tif /.doc file", MsgBoxStyle.Information)
                                Exit Sub
                            End If
                            UnionErrorCode = SplitPDF(System.IO.Path.GetFileName(FilesNames), CStr(Me.SplitNumFromPage.Value), CStr(Me.SplitNumToPage.Value))
                            If Not String.IsNullOrEmpty(UnionErrorCode) Then
                                MsgBox(UnionErrorCode, MsgBoxStyle.Critical)
                                Exit Sub
                            End If
                        End If
                    Else
                        ' With both split values at 0, the single checked file is saved as it is,
                        ' under its own name.
                        UnionErrorCode = SaveFileToAttachment(Me.ShipmentNumber.Text, Me.sDocType, System.IO.Path.GetFileName(FilesNames), GetReferenceDbValue(), "", Me.GetSelectedPrintWithValue)
                    End If
                    If UnionErrorCode = "" Then
                        InitAttachmentGrid(Me.ShipmentNumber.Text)
                        ' On success, the grid is rebuilt and the doc-type selection is reset, the
                        ' same way as in the union branch.
                        Me.Select()
                        MsgBox("Upload Files Success")
                        Me.sDocType = ""
                        'Uncheck Checked Items
                        If Me.tcDocType.SelectedTab.Text = "Common" Then
                            For Each oRes In New Collections.ArrayList(DocTypeCheckedListCommon.CheckedIndices)
                                DocTypeCheckedListCommon.SetItemCheckState(oRes, CheckState.Unchecked)
                            Next
                        ElseIf Me.tcDocType.SelectedTab.Text = "All" Then
                            For Each oRes In New Collections.ArrayList(DocTypeCheckedListAll.CheckedIndices)
                                DocTypeCheckedListAll.SetItemCheckState(oRes, CheckState.Unchecked)
                            Next
                        Else
                            For Each oRes In New Collections.ArrayList(DocTypeCheckedListCustom.CheckedIndices)
                                DocTypeCheckedListCustom.SetItemCheckState(oRes, CheckState.Unchecked)

                            Next
                        End If
                    Else
                        MsgBox("Error Upload Files :" & UnionErrorCode, MsgBoxStyle.Critical)
                    End If
                End If
            Else
                MsgBox("Select Files To Upload", MsgBoxStyle.Exclamation)
            End If
        Catch ex As Exception
            MsgBox("Error Upload Files :" & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function changeFocus(ByVal ctl As System.Windows.Forms.Control)
        ctl.Focus()
    End Function

    Private Function GetReferenceDbValue() As String
        Dim sValue As String = String.Empty
        Try
            sValue = Me.txt_reference.Text
            ' The value is built as a SQL literal: empty text gives NULL, and otherwise it is
            ' quoted with inner quotes doubled, so AB'1 becomes 'AB''1'. IIf evaluates both
            ' branches, and If(sValue, "") keeps the quoted branch from failing when Text is
            ' Nothing.
            sValue = IIf(String.IsNullOrEmpty(sValue), "NULL", "'" & If(sValue, "").Replace("'", "''") & "'")
        Catch ex As Exception
            sValue = "NULL"
        End Try
        Return sValue
    End Function

    Private Function SplitPDF(ByVal sFileName As String, ByVal SptitFromPage As String, ByVal SplitToPage As String) As String
        Dim sCmdPath As String = ""
        Dim i As Integer
        Dim Pages As String
        Dim FileNames() As String
        Dim SplitFileName As String
        Dim SplitByChunks As String = ""
        Dim MoreThanPageNumber As Boolean = False
        Dim sErrorMessage As String = ""
        Dim Res As String = ""

        Try
            If Not System.IO.Directory.Exists(Me.sFilesSplitPath) Then
                System.IO.Directory.CreateDirectory(Me.sFilesSplitPath)
            End If
            ' The source is copied into the split folder. Copy throws if a file of that name is
            ' already there, and the catch then returns the error text.
            System.IO.File.Copy(Me.sFilesPath & sFileName, Me.sFilesSplitPath & sFileName)

            Dim oSplitCmd As New Text.StringBuilder

            sCmdPath = Me.sFilesSplitPath & Me.ShipmentNumber.Text & "_" & Me.sDocType

            ' The batch file is named after the file number and doc type, and runs the Split class
            ' from lsJARFilePath on the copied file. Percent signs are doubled because a batch
            ' file treats % as a variable marker.
            Dim wr As StreamWriter = File.CreateText(sCmdPath & ".bat")

            oSplitCmd.Append("java -cp ")
            oSplitCmd.Append("""" & lsJARFilePath & """")
            oSplitCmd.Append(" Split ")
            oSplitCmd.Append("""" & (Me.sFilesSplitPath & sFileName).Replace("%", "%%") & """ ")

            wr.Write(oSplitCmd.ToString)
            wr.Flush()
            wr.Close()
            ' The last argument makes Shell wait until the batch process ends before the output is
            ' read.
            Call Shell("""" & sCmdPath & ".bat""", AppWinStyle.Hide, True)

            System.Threading.Thread.Sleep(500)

            If System.IO.File.Exists(sCmdPath & ".bat") = True Then
                System.IO.File.Delete(sCmdPath & ".bat")
            End If

            If System.IO.File.Exists(Me.sFilesSplitPath & sFileName) = True Then
                System.IO.File.Delete(Me.sFilesSplitPath & sFileName)
            End If

            ' Any PDF in the split folder counts as split output. This works only because every
            ' run ends by emptying the folder.
            FileNames = System.IO.Directory.GetFiles(Me.sFilesSplitPath, "*.pdf")

            If FileNames.Length = 0 Then
                Res = String.Format("Failed to split your document")
                Return Res
            End If

            If FileNames.Length > 0 Then

                ' Pages is a String that holds numbers here. When To minus From is above 120, the
                ' first chunk is cut to 120 pages. From 1 and To 200 gives a difference of 199, so
                ' pages 1 to 120 go first and 121 to 200 follow. From 1 and To 121 gives 120, so
                ' all 121 pages go in one chunk.
                Pages = CDbl(SplitToPage) - CDbl(SptitFromPage)
                If CInt(Pages) > 120 Then
                    ' The first part holds the first 120 pages of the range.
                    Pages = CInt(SptitFromPage) + 119
                    MoreThanPageNumber = True
                Else
                    Pages = SplitToPage
                End If

                For i = CInt(SptitFromPage) To CInt(Pages)

                    ' Page files are expected as <name>_page<i>.pdf in the split folder, and page
                    ' numbers with no file are skipped.
                    SplitFileName = Me.sFilesSplitPath & System.IO.Path.GetFileNameWithoutExtension(sFileName) & "_page" & i.ToString & ".pdf"
                    If System.IO.File.Exists(SplitFileName) = True Then

                        If SplitByChunks <> "" Then
                            SplitByChunks += "$$$"
                        End If
                        SplitByChunks += SplitFileName
                    End If
                Next

                If MoreThanPageNumber = True Then

                    If SplitByChunks <> "" Then

                        ' Two or more pages are merged into ShipmentNumber_DocType.pdf and saved.
                        ' A single page is saved straight from the split folder, which is why that
                        ' call passes sFilesSplitPath.
                        If SplitByChunks.IndexOf("$$$") > -1 Then
                            sErrorMessage = UnionFiles(SplitByChunks, Me.ShipmentNumber.Text, Me.sDocType)
                            If sErrorMessage = "" Then

                                sErrorMessage = SaveFileToAttachment(Me.ShipmentNumber.Text, Me.sDocType, Me.ShipmentNumber.Text & "_" & Me.sDocType & ".pdf", GetReferenceDbValue(), "", Me.GetSelectedPrintWithValue)

                            End If
                        Else
                            sErrorMessage = SaveFileToAttachment(Me.ShipmentNumber.Text, Me.sDocType, System.IO.Path.GetFileName(SplitByChunks), GetReferenceDbValue(), Me.sFilesSplitPath, Me.GetSelectedPrintWithValue)
                        End If

                        ' The second chunk is only collected here. The block after the If merges
                        ' or saves it in the same way as the first chunk.
                        SplitByChunks = ""
                        For i = CInt(Pages) + 1 To CInt(SplitToPage)
                            System.Threading.Thread.Sleep(500)
                            SplitFileName = Me.sFilesSplitPath & System.IO.Path.GetFileNameWithoutExtension(sFileName) & "_page" & i.ToString & ".pdf"
                            If System.IO.File.Exists(SplitFileName) = True Then

                                If SplitByChunks <> "" Then
                                    SplitByChunks += "$$$"
                                End If
                                SplitByChunks += SplitFileName
                            End If

                        Next
                    End If

                End If

            End If

            ' For a range of up to 120 difference, this is the only save. For a longer range, it
            ' handles the pages after the first 120.
            If SplitByChunks <> "" Then

                If SplitByChunks.IndexOf("$$$") > -1 Then
                    sErrorMessage = UnionFiles(SplitByChunks, Me.ShipmentNumber.Text, Me.sDocType)
                    If sErrorMessage = "" Then
                        sErrorMessage = SaveFileToAttachment(Me.ShipmentNumber.Text, Me.sDocType, Me.ShipmentNumber.Text & "_" & Me.sDocType & ".pdf", GetReferenceDbValue(), "", Me.GetSelectedPrintWithValue)
                    End If
                Else
                    sErrorMessage = SaveFileToAttachment(Me.ShipmentNumber.Text, Me.sDocType, System.IO.Path.GetFileName(SplitByChunks), GetReferenceDbValue(), Me.sFilesSplitPath, Me.GetSelectedPrintWithValue)
                End If

            End If

            ' When more than five files are left in the split folder, the code waits 1.5 seconds
            ' before deleting every file in it.
            If System.IO.Directory.GetFiles(Me.sFilesSplitPath, "*.*").Length > 5 Then
                System.Threading.Thread.Sleep(1500)
            End If

            For Each sSplitFile As String In System.IO.Directory.GetFiles(Me.sFilesSplitPath, "*.*")
                System.IO.File.Delete(sSplitFile)
            Next
            ' The merged ShipmentNumber_DocType.pdf is removed from sFilesPath once it has been
            ' saved.
            If System.IO.File.Exists(Me.sFilesPath & Me.ShipmentNumber.Text & "_" & Me.sDocType & ".pdf") Then
                System.IO.File.Delete(Me.sFilesPath & Me.ShipmentNumber.Text & "_" & Me.sDocType & ".pdf")
            End If

            Res = sErrorMessage
            Return Res
        Catch ex As Exception
            Res = "Error SplitPDF In " + ex.Message
            Return Res
        End Try


    End Function

End Class
