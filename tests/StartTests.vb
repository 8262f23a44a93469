''' <summary>The window's start and the mails waiting to be attached.</summary>
Public Class StartTests

    <Fact>
    Public Sub StartFillsTheWindowFromTheDatabase()
        ' With no arguments, Mail only empties the folder, so the window starts with no files.
        Ui.Mail()
        Dim user = Environment.GetEnvironmentVariable("USERNAME")
        ' The user row is keyed by the USERNAME environment variable, so the form finds this user
        ' and their default department OI.
        Ui.Sql("INSERT INTO tbl_Admin_Users (UserId, UserName) VALUES (7, '" & user & "')")
        Ui.Sql("INSERT INTO tbl_Admin_Users_Department (UserId, Department, DefaultDepartment) VALUES (7, 'OI', 'Y')")
        Ui.Sql("INSERT INTO Tbl_001_Entities (EntityId, EntityName) VALUES ('C100', 'Acme Imports')")
        ' The entity and its IM row put "Acme Imports -(C100)" among the importer suggestions.
        Ui.Sql("INSERT INTO Tbl_001_IM (EntityID) VALUES ('C100')")
        Try
            Ui.Run(Sub(ui)
                       Dim f = ui.Open()
                       ' The title ends with the database server and the program name.
                       Assert.EndsWith("   127.0.0.1,14331(OutlookAttachment)", f.Text)
                       Assert.Equal({"Bill of Lading", "Invoice", "Packing List"}, f.DocTypeCheckedListCommon.Items.Cast(Of String)())
                       Assert.Equal({"Bill of Lading", "COA", "Customs Declaration", "Invoice", "Manifest", "Packing List"}, f.DocTypeCheckedListAll.Items.Cast(Of String)())
                       Assert.Equal({"Customs Release", "Import License"}, f.DocTypeCheckedListCustom.Items.Cast(Of String)())
                       Assert.Contains("Acme Imports -(C100)", f.txtImporterCode.AutoCompleteCustomSource.Cast(Of String)())
                       Assert.Equal("OI", f.cmbDepartment.SelectedValue)
                       ' The print-with list starts with a blank entry.
                       Assert.Equal({"   ", "Invoice", "Customs Declaration"}, f.cmb_printWith.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("FieldName1"))))
                       Assert.Equal({"All", "HO", "MA", "DI"}, f.cmbWbType.Items.Cast(Of String)())
                       ' The default search period runs from seven days ago to today.
                       Assert.Equal(Date.Today.AddDays(-7), f.FromOpenDateTime.Value.Date)
                       Assert.Equal(Date.Today, f.ToOpenDateTimePicker.Value.Date)
                       Assert.Empty(ui.Messages)
                   End Sub)
        Finally
            ' The user rows are removed even when an assertion above fails.
            Ui.Sql("DELETE FROM tbl_Admin_Users_Department WHERE UserId = 7")
            Ui.Sql("DELETE FROM tbl_Admin_Users WHERE UserId = 7")
        End Try
        ' A set-up step that fails is told, not passed over.
        Dim icon = AppDomain.CurrentDomain.BaseDirectory & "ImgNextPage.jpg"
        ' With the image moved away, the form's set-up fails, and exactly one message box must
        ' report it.
        File.Move(icon, icon & ".away")
        Try
            Ui.Run(Sub(ui)
                       ui.Open()
                       Assert.StartsWith("Error In InitContronl :", Assert.Single(ui.Messages))
                   End Sub)
        Finally
            ' The image is put back whatever the outcome.
            File.Move(icon & ".away", icon)
        End Try
    End Sub

    <Fact>
    Public Sub InboxExtractsArchivesDropsSpacesAndOtherExtensions()
        ' The mail holds a PDF whose name has a space, a text file, and an archive holding a
        ' second PDF.
        Ui.Mail("my invoice.pdf", Ui.Pdf(1), "notes.txt", New Byte() {1}, "scan.rar", Rar("packing list.pdf", Ui.Pdf(2)))
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   Assert.Empty(ui.Messages)
                   ' Spaces are dropped from names, the text file is left out, and the archive's
                   ' PDF is offered in its place.
                   Assert.Equal({"myinvoice.pdf", "packinglist.pdf"}, f.FilesCheckedList.Items.Cast(Of String)().OrderBy(Function(n) n))
                   ' The folder itself ends with only the two PDFs, so the archive and the text
                   ' file are removed from it.
                   Assert.Equal({"myinvoice.pdf", "packinglist.pdf"}, Directory.GetFiles(Ui.MailFolder).Select(Function(p) Path.GetFileName(p)).OrderBy(Function(n) n))
                   ' The extracted file keeps the original two-page PDF's bytes.
                   Assert.Equal(Ui.Pdf(2), File.ReadAllBytes(Ui.MailFolder & "packinglist.pdf"))
               End Sub)
    End Sub

    ''' <summary>A RAR 4 archive holding one stored (uncompressed) file.</summary>
    Private Shared Function Rar(ByVal name As String, ByVal data As Byte()) As Byte()
        Dim archive As New MemoryStream()
        Dim w As New BinaryWriter(archive)
        w.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, &H7, 0})
        Dim header = Sub(body As Byte())
                         ' Each header is written as the low 16 bits of its body's CRC-32,
                         ' followed by the body.
                         w.Write(CUShort(Crc32(body) And &HFFFF))
                         w.Write(body)
                     End Sub
        header(New Byte() {&H73, 0, 0, 13, 0, 0, 0, 0, 0, 0, 0})
        Dim fileHeader As New MemoryStream()
        Dim h As New BinaryWriter(fileHeader)
        ' The size counts the two-byte CRC, the 30 bytes written here and the name. For example,
        ' "packing list.pdf" (16 characters) gives 48.
        h.Write(CByte(&H74)) : h.Write(CUShort(&H8000)) : h.Write(CUShort(32 + name.Length))
        ' The packed and unpacked sizes are both data.Length, because the data is written as it
        ' is.
        h.Write(data.Length) : h.Write(data.Length) : h.Write(CByte(3)) : h.Write(Crc32(data))
        ' Both untyped hex literals are Integers, so each one writes four bytes.
        h.Write(&H5A210000) : h.Write(CByte(20)) : h.Write(CByte(&H30)) : h.Write(CUShort(name.Length)) : h.Write(&H81A4)
        h.Write(Text.Encoding.ASCII.GetBytes(name))
        header(fileHeader.ToArray())
        ' The file's bytes follow its header directly.
        w.Write(data)
        w.Write(New Byte() {&HC4, &H3D, &H7B, 0, &H40, 7, 0})
        Return archive.ToArray()
    End Function

    Private Shared Function Crc32(ByVal data As Byte()) As UInteger
        ' This is the reflected CRC-32: the register starts at all ones and the result is inverted
        ' at the end.
        Dim crc = &HFFFFFFFFUI
        For Each b In data
            crc = crc Xor b
            For k = 1 To 8
                ' Each bit shifts right, and the polynomial is XORed in whenever the bit shifted
                ' out was set.
                crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
            Next
        Next
        Return Not crc
    End Function
End Class
