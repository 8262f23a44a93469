''' <summary>Uploading one file, opening and deleting attachments.</summary>
Public Class AttachmentTests

    ''' <summary>Opens the form on a file with doc type Invoice checked and the named mails checked.</summary>
    Friend Shared Function Prepare(ByVal ui As Ui, ByVal number As Long, ByVal ParamArray mails As String()) As OutlookAttachment.Form1
        Dim f = ui.Open()
        ' Checking Invoice here and each named mail below lets a following click on btnUploadFiles
        ' pass the doc-type and checked-file tests.
        Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
        f.ShipmentNumber.Text = number.ToString()
        For Each mail In mails
            Ui.Check(f.FilesCheckedList, mail)
        Next
        Return f
    End Function

    Friend Shared Function Attachments(ByVal number As Long) As DataRowCollection
        ' The inner join lists an attachment only together with its body row. Ordering by
        ' LineNumber makes index 0 the first upload. ModuleID is compared as text, so 90010
        ' becomes '90010'.
        Return Ui.Rows("SELECT m.FileName, m.ModuleType, m.LineNumber, m.AddedbyUser, m.FileSize, m.DocType, m.Reference, m.PrintWith, i.Body " &
                       "FROM tbl_027_ModuleAttachments m JOIN tbl_Import_Attachment i USING (ModuleType, ModuleID, LineNumber) " &
                       "WHERE m.ModuleID = '" & number & "' ORDER BY m.LineNumber")
    End Function

    Private Shared Function Column(ByVal f As OutlookAttachment.Form1, ByVal name As String) As Integer
        ' Index of the grid column with that name, used as the column of a
        ' DataGridViewCellEventArgs that stands for a click in that column.
        Return f.DgViewAttachment.Columns(name).Index
    End Function

    <Fact>
    Public Sub UploadingOneFileStoresItAndListsIt()
        Ui.Shipment(90010, "90010001")
        Dim invoice = Ui.Pdf(1)
        Ui.Mail("invoice.pdf", invoice)
        Ui.Run(Sub(ui)
                   Dim f = Prepare(ui, 90010, "invoice.pdf")
                   f.btnUploadFiles.PerformClick()
                   Assert.Equal({"Upload Files Success"}, ui.Messages)
                   Dim row = Attachments(90010)(0)
                   ' Every value is compared as its ToString, so a null Reference (DBNull) matches
                   ' the empty string. FileSize must equal the byte count of the mailed PDF, and
                   ' the name is INV_<shipment>_<line>.pdf.
                   Assert.Equal({"INV_90010_1.pdf", "FILE", "1", "58", invoice.Length.ToString(), "1", "", "2"},
                                {row("FileName"), row("ModuleType"), row("LineNumber"), row("AddedbyUser"), row("FileSize"), row("DocType"), row("Reference").ToString(), row("PrintWith")}.Select(Function(v) CStr(v.ToString())))
                   Assert.Equal(invoice, row("Body"))
                   Assert.Equal("INV_90010_1.pdf", f.DgViewAttachment.Rows(0).Cells("FileName").Value)
                   ' A successful upload unchecks the doc types, so each later upload below checks
                   ' Invoice again first.
                   Assert.Empty(f.DocTypeCheckedListCommon.CheckedItems)

                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   f.txt_reference.Text = "REF-1"
                   ' Choosing the first print-with entry stores PrintWith empty, where the
                   ' untouched form stored 2. The second upload takes LineNumber 2.
                   f.cmb_printWith.SelectedIndex = 0
                   f.btnUploadFiles.PerformClick()
                   Dim second = Attachments(90010)(1)
                   Assert.Equal({"2", "REF-1", ""}, {second("LineNumber").ToString(), second("Reference").ToString(), second("PrintWith").ToString()})

                   ' A body row left behind at the next line number: the upload is not reported a success.
                   Ui.Sql("INSERT INTO tbl_Import_Attachment (ModuleType, ModuleID, LineNumber) VALUES ('FILE', '90010', 3)")
                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   f.btnUploadFiles.PerformClick()
                   Assert.StartsWith("Error Upload Files :", ui.Messages.Last())
               End Sub)
        ' Storing a file that cannot be read gives up after a few tries.
        Dim storing = Task.Run(Sub() Call New OutlookAttachment.VBFunctions().File2SqlBlob("FILE", "90010", 1, Ui.MailFolder & "gone.pdf"))
        ' Wait rethrows the file error wrapped in an AggregateException. If the tries still run
        ' after 30 seconds, Wait returns False without throwing and the assertion fails, so the
        ' tries must end within that time.
        Assert.ThrowsAny(Of AggregateException)(Sub() storing.Wait(30000))
    End Sub

    <Fact>
    Public Sub UploadRefusesWithoutDocTypeFileReferenceOrCheckedFile()
        ' This bare shipment row is inserted directly rather than through Ui.Shipment. With it,
        ' the third click is refused for the missing reference.
        Ui.Sql("INSERT INTO Tbl_002_Shipment (ShipmentNumber, OpenDate, Department, ImporterCode) VALUES (91020, getdate(), 'AI', 'C200')")
        Ui.Mail("invoice.pdf", Ui.Pdf(1))
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   Ui.Check(f.FilesCheckedList, "invoice.pdf")
                   ' Each click fixes one more thing than the one before, so the four messages
                   ' show the order of the checks: doc type, file number, reference, then a
                   ' checked file.
                   f.btnUploadFiles.PerformClick()
                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   f.btnUploadFiles.PerformClick()
                   f.ShipmentNumber.Text = "91020"
                   f.btnUploadFiles.PerformClick()
                   f.txt_reference.Text = "R1"
                   f.FilesCheckedList.SetItemChecked(0, False)
                   f.btnUploadFiles.PerformClick()
                   Assert.Equal({"Please Choose Doc Type", "Please Fill File Number",
                                 String.Format("{1}Reference Number{1} is mandatory for {1}COA{1} documents {0} in Cydetia shipments ", vbNewLine, Chr(34)),
                                 "Select Files To Upload"}, ui.Messages)
                   Assert.Equal(0, Attachments(91020).Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub ClickingAnAttachmentWritesItBackAndDeleteRemovesIt()
        Ui.Shipment(92010, "92010001")
        ' This second shipment has waybill type MA and is used at the end as a master file.
        Ui.Shipment(92020, "92020001", waybillType:="MA")
        Dim invoice = Ui.Pdf(1)
        Ui.Mail("invoice.pdf", invoice)
        Ui.Run(Sub(ui)
                   Dim f = Prepare(ui, 92010, "invoice.pdf")
                   f.btnUploadFiles.PerformClick()
                   Dim written = Ui.Setting("ViewAttachmentPath") & "Attachments/INV_92010_1.pdf"
                   ' Deleted first, so that the ReadAllBytes below proves the click wrote the file
                   ' and not an earlier run.
                   If File.Exists(written) Then File.Delete(written)
                   ' Mono 6.8 refuses to hand a document to the desktop's program (Process.Start on a
                   ' file that is not executable: "Access denied", mono/mono#17204) once it is written.
                   Dim opening = Record.Exception(Sub() Ui.Raise(f.DgViewAttachment, "OnCellContentClick", New DataGridViewCellEventArgs(Column(f, "FileName"), 0)))
                   ' Passes when opening raised nothing, or raised with a Win32Exception inside.
                   ' The exception text is the failure message.
                   Assert.True(opening Is Nothing OrElse TypeOf opening.InnerException Is ComponentModel.Win32Exception, CStr(opening?.ToString()))
                   Assert.Equal(invoice, File.ReadAllBytes(written))

                   ' This is the answer given to the delete question: No keeps the attachment, Yes
                   ' deletes it.
                   ui.Answer = DialogResult.No
                   Ui.Raise(f.DgViewAttachment, "OnCellContentClick", New DataGridViewCellEventArgs(Column(f, "delete"), 0))
                   Assert.Equal(1, Attachments(92010).Count)
                   ui.Answer = DialogResult.Yes
                   Ui.Raise(f.DgViewAttachment, "OnCellContentClick", New DataGridViewCellEventArgs(Column(f, "delete"), 0))
                   Assert.Equal({"Upload Files Success", "Delete Attachment?", "Delete Attachment?", "Delete File Success"}, ui.Messages)
                   ' Both the attachment row and its body row are gone.
                   Assert.Equal(0, Ui.Rows("SELECT 1 FROM tbl_027_ModuleAttachments WHERE ModuleID = '92010' UNION ALL SELECT 1 FROM tbl_Import_Attachment WHERE ModuleID = '92010'").Count)
                   Assert.Equal(0, f.DgViewAttachment.Rows.Count)

                   ' A Manifest of a master file is deleted as the MASTER attachment it was opened as.
                   f.tcDocType.SelectedIndex = 1
                   Ui.Check(f.DocTypeCheckedListAll, "Manifest")
                   f.ShipmentNumber.Text = "92020"
                   f.btnUploadFiles.PerformClick()
                   ' Uploaded on a master shipment, the attachment is stored under module type
                   ' MASTER instead of FILE.
                   Assert.Equal("MASTER", Attachments(92020)(0)("ModuleType"))
                   ' Answer is still Yes from above, so this click deletes at once.
                   Ui.Raise(f.DgViewAttachment, "OnCellContentClick", New DataGridViewCellEventArgs(Column(f, "delete"), 0))
                   Assert.Equal(0, Attachments(92020).Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub ClickingAnAttachmentWithoutStoredBytesSaysSo()
        Ui.Shipment(93010, "93010001")
        Ui.Mail("invoice.pdf", Ui.Pdf(1))
        Ui.Run(Sub(ui)
                   Dim f = Prepare(ui, 93010, "invoice.pdf")
                   f.btnUploadFiles.PerformClick()
                   Ui.Sql("UPDATE tbl_Import_Attachment SET Body = NULL WHERE ModuleID = '93010'")
                   ' The same message comes whether Body is NULL or the body row is gone. It has
                   ' to match the form's text letter for letter.
                   Ui.Raise(f.DgViewAttachment, "OnCellContentClick", New DataGridViewCellEventArgs(Column(f, "FileName"), 0))
                   Ui.Sql("DELETE FROM tbl_Import_Attachment WHERE ModuleID = '93010'")
                   Ui.Raise(f.DgViewAttachment, "OnCellContentClick", New DataGridViewCellEventArgs(Column(f, "FileName"), 0))
                   Assert.Equal({"Upload Files Success", "File Not Exsits", "File Not Exsits"}, ui.Messages)
               End Sub)
    End Sub
End Class
