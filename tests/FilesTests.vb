Imports System.Drawing.Imaging

''' <summary>Previewing mails, merging several into one PDF, and page ranges.</summary>
Public Class FilesTests

    Private Shared Function CurrentPage(ByVal f As OutlookAttachment.Form1) As Integer
        ' Reads the form's private instance field currentPage by reflection: the page of the shown
        ' TIFF, counted from 0.
        Return CInt(GetType(OutlookAttachment.Form1).GetField("currentPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>A grey TIFF of two pages, uncompressed, its pages 20 and 30 pixels square.</summary>
    Private Shared Function Tiff() As Byte()
        Dim result As New MemoryStream()
        Dim w As New BinaryWriter(result)
        ' After the header comes 8, the offset of the first directory, which begins right after
        ' these eight bytes.
        w.Write(New Byte() {&H49, &H49, 42, 0})
        w.Write(8)
        For Each size In {20, 30}
            ' The pixels go right after the directory: its 2-byte count, nine 12-byte entries and
            ' the 4-byte offset of the next one. For the 20 page that is 8+2+108+4 = 122, followed
            ' by 400 bytes. So the 30 page's directory starts at 522 and its pixels at 636.
            Dim pixels = CInt(result.Position) + 2 + 9 * 12 + 4
            Dim entries = {{256, 3, size}, {257, 3, size}, {258, 3, 8}, {259, 3, 1}, {262, 3, 1}, {273, 4, pixels}, {277, 3, 1}, {278, 3, size}, {279, 4, size * size}}
            w.Write(CShort(9))
            For i = 0 To 8
                ' Each entry is tag, type, a count of 1 and the value, 2+2+4+4 = 12 bytes, the
                ' figure used above.
                w.Write(CShort(entries(i, 0))) : w.Write(CShort(entries(i, 1))) : w.Write(1) : w.Write(entries(i, 2))
            Next
            ' The first page points at the second page's directory, just past its own pixels; the
            ' last page writes 0 to end the chain.
            w.Write(If(size = 20, pixels + size * size, 0))
            ' size*size zero bytes, one byte per pixel.
            w.Write(New Byte(size * size - 1) {})
        Next
        Return result.ToArray()
    End Function

    <Fact>
    Public Sub CheckingAMailPreviewsItsKind()
        Ui.Mail("a.pdf", Ui.Pdf(1), "b.tif", Tiff(), "c.doc", New Byte() {1, 2})
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   Ui.Check(f.FilesCheckedList, "a.pdf")
                   Assert.True(f.AxAcroPDF1.Visible)
                   ' The PDF viewer's Text holds the mail's full path.
                   Assert.Equal(Ui.MailFolder & "a.pdf", f.AxAcroPDF1.Text)

                   Ui.Check(f.FilesCheckedList, "b.tif")
                   Assert.False(f.AxAcroPDF1.Visible)
                   Assert.True(f.btnNextPage.Visible)
                   ' Both pages of the TIFF load as frames of one image.
                   Assert.Equal(2, f.PictureBox1.Image.GetFrameCount(FrameDimension.Page))
                   f.btnNextPage.PerformClick()
                   f.btnNextPage.PerformClick()
                   ' The second Next click stays on the last page (index 1). Below, the second
                   ' Prev click stays on page 0.
                   Assert.Equal(1, CurrentPage(f))
                   f.btnPrevPage.PerformClick()
                   f.btnPrevPage.PerformClick()
                   Assert.Equal(0, CurrentPage(f))

                   Ui.Check(f.FilesCheckedList, "c.doc")
                   Assert.True(f.WinWordControl1.Visible)
                   Assert.False(f.PictureBox1.Visible)
                   Assert.Equal(Ui.MailFolder & "c.doc", f.WinWordControl1.Text)
                   ' No file kind here raises a message.
                   Assert.Empty(ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub SeveralPdfsAreMergedIntoOneAttachment()
        Ui.Shipment(10010, "10010001")
        Ui.Mail("one.pdf", Ui.Pdf(2), "two.pdf", Ui.Pdf(3))
        Ui.Run(Sub(ui)
                   ' Yes confirms the merge question that the upload asks.
                   ui.Answer = DialogResult.Yes
                   Dim f = AttachmentTests.Prepare(ui, 10010, "one.pdf", "two.pdf")
                   ' The expected page heights are taken in list order: Pdf(2) then Pdf(3) give
                   ' 101, 102, 101, 102, 103, since each page of Ui.Pdf is 100 plus its page
                   ' number high.
                   Dim expected = f.FilesCheckedList.Items.Cast(Of String)().SelectMany(Function(n) Ui.PageHeights(File.ReadAllBytes(Ui.MailFolder & n))).ToArray()
                   f.btnUploadFiles.PerformClick()
                   Assert.StartsWith("You are going to upload multiple files with ""Print With"" setting set to ""Customs Declaration""", ui.Messages(0))
                   Assert.Equal("Upload Files Success", ui.Messages.Last())
                   Dim row = AttachmentTests.Attachments(10010)(0)
                   Assert.Equal("INV_10010_1.pdf", row("FileName"))
                   Assert.Equal(expected, Ui.PageHeights(CType(row("Body"), Byte())))
               End Sub)
    End Sub

    <Fact>
    Public Sub MergingRefusesTiffsPageRangesAndAnUnansweredQuestion()
        Ui.Shipment(10020, "10020001")
        Ui.Mail("one.pdf", Ui.Pdf(1), "two.pdf", Ui.Pdf(1), "b.tif", Tiff())
        Ui.Run(Sub(ui)
                   ' Answering Cancel to the merge question leaves nothing uploaded.
                   ui.Answer = DialogResult.Cancel
                   Dim f = AttachmentTests.Prepare(ui, 10020, "one.pdf", "two.pdf")
                   f.btnUploadFiles.PerformClick()
                   ui.Answer = DialogResult.Yes
                   f.SplitNumFromPage.Value = 1
                   f.SplitNumToPage.Value = 1
                   ' A page range with two files checked is refused.
                   f.btnUploadFiles.PerformClick()
                   f.SplitNumFromPage.Value = 0
                   f.SplitNumToPage.Value = 0
                   ' With the range cleared, a TIFF among the checked files cannot be merged.
                   Ui.Check(f.FilesCheckedList, "b.tif")
                   f.btnUploadFiles.PerformClick()
                   Assert.Equal({"You Can Select Only One File To Split.", "Can't Union .tif /.doc files"}, ui.Messages.Where(Function(m) Not m.StartsWith("You are going")))
                   ' The question is asked on all three clicks, before the range and TIFF checks
                   ' refuse.
                   Assert.Equal(3, ui.Messages.Where(Function(m) m.StartsWith("You are going")).Count())
                   Assert.Equal(0, AttachmentTests.Attachments(10020).Count)
               End Sub)
    End Sub

    <Fact>
    Public Sub APageRangeIsSavedAsThosePages()
        Ui.Shipment(11010, "11010001")
        Ui.Mail("four.pdf", Ui.Pdf(4))
        Ui.Run(Sub(ui)
                   Dim f = AttachmentTests.Prepare(ui, 11010, "four.pdf")
                   f.SplitNumFromPage.Value = 2
                   ' A From page of 2 without a To page is refused, and the doc type stays checked
                   ' for the next click.
                   f.btnUploadFiles.PerformClick()
                   f.SplitNumToPage.Value = 3
                   f.btnUploadFiles.PerformClick()
                   ' Only a successful upload clears the doc type, hence the recheck before the
                   ' third click.
                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   f.SplitNumFromPage.Value = 4
                   f.SplitNumToPage.Value = 4
                   f.btnUploadFiles.PerformClick()
                   Assert.Equal({"Fill Split To Page", "Upload Files Success", "Upload Files Success"}, ui.Messages)
                   Dim rows = AttachmentTests.Attachments(11010)
                   ' Pages 2 to 3 of Pdf(4) are 102 and 103 high; the single page 4 is 104.
                   Assert.Equal({102, 103}, Ui.PageHeights(CType(rows(0)("Body"), Byte())))
                   Assert.Equal({104}, Ui.PageHeights(CType(rows(1)("Body"), Byte())))
                   ' Splitting leaves no files behind in the split folder.
                   Assert.Empty(Directory.GetFiles(Ui.Setting("AttachmentSplitPath")))
               End Sub)
    End Sub

    <Fact>
    Public Sub APageRangeAbove120PagesIsSavedInTwoParts()
        Ui.Shipment(11020, "11020001")
        Ui.Mail("long.pdf", Ui.Pdf(253))
        Ui.Run(Sub(ui)
                   Dim f = AttachmentTests.Prepare(ui, 11020, "long.pdf")
                   f.SplitNumFromPage.Value = 1
                   f.SplitNumToPage.Value = 122
                   ' Pages 1 to 122 are more than 120, so this range is saved in two parts.
                   f.btnUploadFiles.PerformClick()
                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   f.SplitNumFromPage.Value = 130
                   f.SplitNumToPage.Value = 253
                   f.btnUploadFiles.PerformClick()
                   Assert.Equal({"Upload Files Success", "Upload Files Success"}, ui.Messages)
                   Dim rows = AttachmentTests.Attachments(11020)
                   ' Ranges are stored in parts of 120 pages. 1-122 gives pages 1-120 (heights
                   ' 101-220) and 121-122. 130-253 gives 130-249 (heights 230-349) and 250-253,
                   ' four attachments in all.
                   Assert.Equal(Enumerable.Range(101, 120), Ui.PageHeights(CType(rows(0)("Body"), Byte())))
                   Assert.Equal({221, 222}, Ui.PageHeights(CType(rows(1)("Body"), Byte())))
                   Assert.Equal(Enumerable.Range(230, 120), Ui.PageHeights(CType(rows(2)("Body"), Byte())))
                   Assert.Equal({350, 351, 352, 353}, Ui.PageHeights(CType(rows(3)("Body"), Byte())))
               End Sub)
    End Sub
End Class
