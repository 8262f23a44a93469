Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog
        Me.lblHeader = New System.Windows.Forms.Label
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
        Me.FilesCheckedList = New System.Windows.Forms.CheckedListBox
        Me.PicBoxPanel = New System.Windows.Forms.Panel
        Me.btnNextPage = New System.Windows.Forms.Button
        Me.btnPrevPage = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.DgView = New System.Windows.Forms.DataGridView
        Me.lblFromOpenDate = New System.Windows.Forms.Label
        Me.lblToOpenDate = New System.Windows.Forms.Label
        Me.lblImporterCode = New System.Windows.Forms.Label
        Me.txtImporterCode = New System.Windows.Forms.TextBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.cmbWbType = New System.Windows.Forms.ComboBox
        Me.lblWBType = New System.Windows.Forms.Label
        Me.cmbDepartment = New System.Windows.Forms.ComboBox
        Me.lblDepartment = New System.Windows.Forms.Label
        Me.txtImporterName = New System.Windows.Forms.TextBox
        Me.FromOpenDateTime = New System.Windows.Forms.DateTimePicker
        Me.ToOpenDateTimePicker = New System.Windows.Forms.DateTimePicker
        Me.btnSearch = New System.Windows.Forms.Button
        Me.lblAttachFile = New System.Windows.Forms.Label
        Me.DgViewAttachment = New System.Windows.Forms.DataGridView
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.WinWordControl1 = New WinWordControl.WinWordControl
        Me.AxAcroPDF1 = New AxAcroPDFLib.AxAcroPDF
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnUploadFiles = New System.Windows.Forms.Button
        Me.lblSplitFrom = New System.Windows.Forms.Label
        Me.lblSplitTo = New System.Windows.Forms.Label
        Me.lblFile = New System.Windows.Forms.Label
        Me.ShipmentNumber = New System.Windows.Forms.TextBox
        Me.lblAWB = New System.Windows.Forms.Label
        Me.WaybillNumber = New System.Windows.Forms.TextBox
        Me.SplitNumFromPage = New System.Windows.Forms.NumericUpDown
        Me.SplitNumToPage = New System.Windows.Forms.NumericUpDown
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.tcDocType = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.DocTypeCheckedListCommon = New System.Windows.Forms.CheckedListBox
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.DocTypeCheckedListAll = New System.Windows.Forms.CheckedListBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.DocTypeCheckedListCustom = New System.Windows.Forms.CheckedListBox
        Me.txt_reference = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmb_printWith = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.PbDocType = New System.Windows.Forms.PictureBox
        Me.lblDocType = New System.Windows.Forms.Label
        Me.PbFileMandIcon = New System.Windows.Forms.PictureBox
        Me.bgw_SqlSearch = New System.ComponentModel.BackgroundWorker
        Me.bgw_Open = New System.ComponentModel.BackgroundWorker
        Me.PicBoxPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.DgViewAttachment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.AxAcroPDF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitNumFromPage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitNumToPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.tcDocType.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.PbDocType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PbFileMandIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.Black
        Me.lblHeader.Location = New System.Drawing.Point(7, 354)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(143, 24)
        Me.lblHeader.TabIndex = 12
        Me.lblHeader.Text = "Mails To Attach:"
        '
        'FilesCheckedList
        '
        Me.FilesCheckedList.FormattingEnabled = True
        Me.FilesCheckedList.HorizontalScrollbar = True
        Me.FilesCheckedList.Location = New System.Drawing.Point(11, 377)
        Me.FilesCheckedList.Name = "FilesCheckedList"
        Me.FilesCheckedList.Size = New System.Drawing.Size(299, 169)
        Me.FilesCheckedList.TabIndex = 18
        '
        'PicBoxPanel
        '
        Me.PicBoxPanel.Controls.Add(Me.btnNextPage)
        Me.PicBoxPanel.Controls.Add(Me.btnPrevPage)
        Me.PicBoxPanel.Controls.Add(Me.PictureBox1)
        Me.PicBoxPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PicBoxPanel.Location = New System.Drawing.Point(0, 0)
        Me.PicBoxPanel.Name = "PicBoxPanel"
        Me.PicBoxPanel.Size = New System.Drawing.Size(693, 557)
        Me.PicBoxPanel.TabIndex = 24
        '
        'btnNextPage
        '
        Me.btnNextPage.Image = My.Resources.Resources.ImgNextPage
        Me.btnNextPage.Location = New System.Drawing.Point(299, 5)
        Me.btnNextPage.Name = "btnNextPage"
        Me.btnNextPage.Size = New System.Drawing.Size(26, 26)
        Me.btnNextPage.TabIndex = 2
        Me.btnNextPage.UseVisualStyleBackColor = True
        '
        'btnPrevPage
        '
        Me.btnPrevPage.Image = My.Resources.Resources.ImgPrevPage
        Me.btnPrevPage.Location = New System.Drawing.Point(338, 5)
        Me.btnPrevPage.Name = "btnPrevPage"
        Me.btnPrevPage.Size = New System.Drawing.Size(26, 26)
        Me.btnPrevPage.TabIndex = 1
        Me.btnPrevPage.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(693, 557)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'DgView
        '
        Me.DgView.BackgroundColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.DgView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgView.Location = New System.Drawing.Point(8, 70)
        Me.DgView.Name = "DgView"
        Me.DgView.RowHeadersWidth = 10
        Me.DgView.Size = New System.Drawing.Size(676, 105)
        Me.DgView.TabIndex = 27
        '
        'lblFromOpenDate
        '
        Me.lblFromOpenDate.AutoSize = True
        Me.lblFromOpenDate.Location = New System.Drawing.Point(11, 12)
        Me.lblFromOpenDate.Name = "lblFromOpenDate"
        Me.lblFromOpenDate.Size = New System.Drawing.Size(88, 13)
        Me.lblFromOpenDate.TabIndex = 28
        Me.lblFromOpenDate.Text = "From Open Date:"
        '
        'lblToOpenDate
        '
        Me.lblToOpenDate.AutoSize = True
        Me.lblToOpenDate.Location = New System.Drawing.Point(235, 10)
        Me.lblToOpenDate.Name = "lblToOpenDate"
        Me.lblToOpenDate.Size = New System.Drawing.Size(78, 13)
        Me.lblToOpenDate.TabIndex = 29
        Me.lblToOpenDate.Text = "To Open Date:"
        '
        'lblImporterCode
        '
        Me.lblImporterCode.AutoSize = True
        Me.lblImporterCode.Location = New System.Drawing.Point(13, 42)
        Me.lblImporterCode.Name = "lblImporterCode"
        Me.lblImporterCode.Size = New System.Drawing.Size(48, 13)
        Me.lblImporterCode.TabIndex = 30
        Me.lblImporterCode.Text = "Importer:"
        '
        'txtImporterCode
        '
        Me.txtImporterCode.Location = New System.Drawing.Point(105, 37)
        Me.txtImporterCode.Name = "txtImporterCode"
        Me.txtImporterCode.Size = New System.Drawing.Size(216, 20)
        Me.txtImporterCode.TabIndex = 31
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.cmbWbType)
        Me.Panel2.Controls.Add(Me.lblWBType)
        Me.Panel2.Controls.Add(Me.cmbDepartment)
        Me.Panel2.Controls.Add(Me.lblDepartment)
        Me.Panel2.Controls.Add(Me.txtImporterName)
        Me.Panel2.Controls.Add(Me.FromOpenDateTime)
        Me.Panel2.Controls.Add(Me.ToOpenDateTimePicker)
        Me.Panel2.Controls.Add(Me.btnSearch)
        Me.Panel2.Controls.Add(Me.DgView)
        Me.Panel2.Controls.Add(Me.txtImporterCode)
        Me.Panel2.Controls.Add(Me.lblFromOpenDate)
        Me.Panel2.Controls.Add(Me.lblImporterCode)
        Me.Panel2.Controls.Add(Me.lblToOpenDate)
        Me.Panel2.Location = New System.Drawing.Point(3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(689, 180)
        Me.Panel2.TabIndex = 32
        '
        'cmbWbType
        '
        Me.cmbWbType.FormattingEnabled = True
        Me.cmbWbType.Location = New System.Drawing.Point(502, 9)
        Me.cmbWbType.Name = "cmbWbType"
        Me.cmbWbType.Size = New System.Drawing.Size(121, 21)
        Me.cmbWbType.TabIndex = 39
        '
        'lblWBType
        '
        Me.lblWBType.AutoSize = True
        Me.lblWBType.Location = New System.Drawing.Point(462, 12)
        Me.lblWBType.Name = "lblWBType"
        Me.lblWBType.Size = New System.Drawing.Size(34, 13)
        Me.lblWBType.TabIndex = 38
        Me.lblWBType.Text = "Type:"
        '
        'cmbDepartment
        '
        Me.cmbDepartment.FormattingEnabled = True
        Me.cmbDepartment.Location = New System.Drawing.Point(402, 38)
        Me.cmbDepartment.Name = "cmbDepartment"
        Me.cmbDepartment.Size = New System.Drawing.Size(121, 21)
        Me.cmbDepartment.TabIndex = 37
        '
        'lblDepartment
        '
        Me.lblDepartment.AutoSize = True
        Me.lblDepartment.Location = New System.Drawing.Point(331, 42)
        Me.lblDepartment.Name = "lblDepartment"
        Me.lblDepartment.Size = New System.Drawing.Size(65, 13)
        Me.lblDepartment.TabIndex = 36
        Me.lblDepartment.Text = "Department:"
        '
        'txtImporterName
        '
        Me.txtImporterName.Enabled = False
        Me.txtImporterName.Location = New System.Drawing.Point(438, 7)
        Me.txtImporterName.Name = "txtImporterName"
        Me.txtImporterName.Size = New System.Drawing.Size(18, 20)
        Me.txtImporterName.TabIndex = 35
        Me.txtImporterName.Visible = False
        '
        'FromOpenDateTime
        '
        Me.FromOpenDateTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromOpenDateTime.Location = New System.Drawing.Point(105, 7)
        Me.FromOpenDateTime.Name = "FromOpenDateTime"
        Me.FromOpenDateTime.Size = New System.Drawing.Size(123, 20)
        Me.FromOpenDateTime.TabIndex = 34
        '
        'ToOpenDateTimePicker
        '
        Me.ToOpenDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToOpenDateTimePicker.Location = New System.Drawing.Point(313, 7)
        Me.ToOpenDateTimePicker.Name = "ToOpenDateTimePicker"
        Me.ToOpenDateTimePicker.Size = New System.Drawing.Size(119, 20)
        Me.ToOpenDateTimePicker.TabIndex = 33
        '
        'btnSearch
        '
        Me.btnSearch.BackColor = System.Drawing.SystemColors.Control
        Me.btnSearch.Image = My.Resources.Resources.locate_small
        Me.btnSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSearch.Location = New System.Drawing.Point(548, 38)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 32
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'lblAttachFile
        '
        Me.lblAttachFile.AutoSize = True
        Me.lblAttachFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblAttachFile.Location = New System.Drawing.Point(7, 549)
        Me.lblAttachFile.Name = "lblAttachFile"
        Me.lblAttachFile.Size = New System.Drawing.Size(165, 24)
        Me.lblAttachFile.TabIndex = 33
        Me.lblAttachFile.Text = "Attachment In File:"
        '
        'DgViewAttachment
        '
        Me.DgViewAttachment.BackgroundColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.DgViewAttachment.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgViewAttachment.Location = New System.Drawing.Point(11, 571)
        Me.DgViewAttachment.Name = "DgViewAttachment"
        Me.DgViewAttachment.RowHeadersWidth = 5
        Me.DgViewAttachment.Size = New System.Drawing.Size(299, 196)
        Me.DgViewAttachment.TabIndex = 34
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.Red
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Location = New System.Drawing.Point(316, 12)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.AutoScroll = True
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SplitContainer1.Panel2.Controls.Add(Me.WinWordControl1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.AxAcroPDF1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.PicBoxPanel)
        Me.SplitContainer1.Size = New System.Drawing.Size(695, 753)
        Me.SplitContainer1.SplitterDistance = 188
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 35
        '
        'WinWordControl1
        '
        Me.WinWordControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WinWordControl1.Location = New System.Drawing.Point(0, 0)
        Me.WinWordControl1.Name = "WinWordControl1"
        Me.WinWordControl1.Size = New System.Drawing.Size(693, 557)
        Me.WinWordControl1.TabIndex = 37
        '
        'AxAcroPDF1
        '
        Me.AxAcroPDF1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AxAcroPDF1.Enabled = True
        Me.AxAcroPDF1.Location = New System.Drawing.Point(0, 0)
        Me.AxAcroPDF1.Name = "AxAcroPDF1"
        Me.AxAcroPDF1.OcxState = CType(resources.GetObject("AxAcroPDF1.OcxState"), System.Windows.Forms.AxHost.State)
        Me.AxAcroPDF1.Size = New System.Drawing.Size(693, 557)
        Me.AxAcroPDF1.TabIndex = 20
        '
        'btnUploadFiles
        '
        Me.btnUploadFiles.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.btnUploadFiles.BackgroundImage = My.Resources.Resources.Link
        Me.btnUploadFiles.Image = My.Resources.Resources.Link
        Me.btnUploadFiles.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnUploadFiles.Location = New System.Drawing.Point(242, 283)
        Me.btnUploadFiles.Name = "btnUploadFiles"
        Me.btnUploadFiles.Size = New System.Drawing.Size(39, 39)
        Me.btnUploadFiles.TabIndex = 21
        Me.ToolTip1.SetToolTip(Me.btnUploadFiles, "Upload Files")
        Me.btnUploadFiles.UseVisualStyleBackColor = False
        '
        'lblSplitFrom
        '
        Me.lblSplitFrom.AutoSize = True
        Me.lblSplitFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblSplitFrom.Location = New System.Drawing.Point(4, 255)
        Me.lblSplitFrom.Name = "lblSplitFrom"
        Me.lblSplitFrom.Size = New System.Drawing.Size(100, 13)
        Me.lblSplitFrom.TabIndex = 19
        Me.lblSplitFrom.Text = "Split From Page:"
        Me.ToolTip1.SetToolTip(Me.lblSplitFrom, "Defalut 0-0: Attach full document")
        '
        'lblSplitTo
        '
        Me.lblSplitTo.AutoSize = True
        Me.lblSplitTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblSplitTo.Location = New System.Drawing.Point(164, 255)
        Me.lblSplitTo.Name = "lblSplitTo"
        Me.lblSplitTo.Size = New System.Drawing.Size(26, 13)
        Me.lblSplitTo.TabIndex = 21
        Me.lblSplitTo.Text = "To:"
        Me.ToolTip1.SetToolTip(Me.lblSplitTo, "Defalut 0-0: Attach full document")
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblFile.Location = New System.Drawing.Point(4, 205)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(31, 13)
        Me.lblFile.TabIndex = 4
        Me.lblFile.Text = "File:"
        '
        'ShipmentNumber
        '
        Me.ShipmentNumber.Location = New System.Drawing.Point(106, 202)
        Me.ShipmentNumber.Name = "ShipmentNumber"
        Me.ShipmentNumber.Size = New System.Drawing.Size(130, 20)
        Me.ShipmentNumber.TabIndex = 5
        '
        'lblAWB
        '
        Me.lblAWB.AutoSize = True
        Me.lblAWB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblAWB.Location = New System.Drawing.Point(4, 230)
        Me.lblAWB.Name = "lblAWB"
        Me.lblAWB.Size = New System.Drawing.Size(39, 13)
        Me.lblAWB.TabIndex = 17
        Me.lblAWB.Text = "AWB:"
        '
        'WaybillNumber
        '
        Me.WaybillNumber.Location = New System.Drawing.Point(106, 227)
        Me.WaybillNumber.Name = "WaybillNumber"
        Me.WaybillNumber.Size = New System.Drawing.Size(130, 20)
        Me.WaybillNumber.TabIndex = 18
        '
        'SplitNumFromPage
        '
        Me.SplitNumFromPage.Location = New System.Drawing.Point(106, 253)
        Me.SplitNumFromPage.Maximum = New Decimal(New Integer() {999, 0, 0, 0})
        Me.SplitNumFromPage.Name = "SplitNumFromPage"
        Me.SplitNumFromPage.Size = New System.Drawing.Size(40, 20)
        Me.SplitNumFromPage.TabIndex = 23
        '
        'SplitNumToPage
        '
        Me.SplitNumToPage.Location = New System.Drawing.Point(196, 253)
        Me.SplitNumToPage.Maximum = New Decimal(New Integer() {500, 0, 0, 0})
        Me.SplitNumToPage.Name = "SplitNumToPage"
        Me.SplitNumToPage.Size = New System.Drawing.Size(40, 20)
        Me.SplitNumToPage.TabIndex = 24
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.GradientActiveCaption
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.tcDocType)
        Me.Panel1.Controls.Add(Me.txt_reference)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.cmb_printWith)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PbDocType)
        Me.Panel1.Controls.Add(Me.lblDocType)
        Me.Panel1.Controls.Add(Me.PbFileMandIcon)
        Me.Panel1.Controls.Add(Me.SplitNumToPage)
        Me.Panel1.Controls.Add(Me.SplitNumFromPage)
        Me.Panel1.Controls.Add(Me.lblSplitTo)
        Me.Panel1.Controls.Add(Me.lblSplitFrom)
        Me.Panel1.Controls.Add(Me.btnUploadFiles)
        Me.Panel1.Controls.Add(Me.WaybillNumber)
        Me.Panel1.Controls.Add(Me.lblAWB)
        Me.Panel1.Controls.Add(Me.ShipmentNumber)
        Me.Panel1.Controls.Add(Me.lblFile)
        Me.Panel1.Location = New System.Drawing.Point(11, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(299, 339)
        Me.Panel1.TabIndex = 22
        '
        'tcDocType
        '
        Me.tcDocType.Controls.Add(Me.TabPage1)
        Me.tcDocType.Controls.Add(Me.TabPage2)
        Me.tcDocType.Controls.Add(Me.TabPage3)
        Me.tcDocType.Location = New System.Drawing.Point(3, 27)
        Me.tcDocType.Name = "tcDocType"
        Me.tcDocType.SelectedIndex = 0
        Me.tcDocType.Size = New System.Drawing.Size(284, 169)
        Me.tcDocType.TabIndex = 34
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DocTypeCheckedListCommon)
        Me.TabPage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(276, 143)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Common"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DocTypeCheckedListCommon
        '
        Me.DocTypeCheckedListCommon.FormattingEnabled = True
        Me.DocTypeCheckedListCommon.Location = New System.Drawing.Point(1, 1)
        Me.DocTypeCheckedListCommon.MultiColumn = True
        Me.DocTypeCheckedListCommon.Name = "DocTypeCheckedListCommon"
        Me.DocTypeCheckedListCommon.Size = New System.Drawing.Size(273, 139)
        Me.DocTypeCheckedListCommon.TabIndex = 27
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.DocTypeCheckedListAll)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(276, 143)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "All"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'DocTypeCheckedListAll
        '
        Me.DocTypeCheckedListAll.FormattingEnabled = True
        Me.DocTypeCheckedListAll.Location = New System.Drawing.Point(1, 1)
        Me.DocTypeCheckedListAll.MultiColumn = True
        Me.DocTypeCheckedListAll.Name = "DocTypeCheckedListAll"
        Me.DocTypeCheckedListAll.Size = New System.Drawing.Size(273, 139)
        Me.DocTypeCheckedListAll.TabIndex = 28
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.DocTypeCheckedListCustom)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(276, 143)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Custom"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'DocTypeCheckedListCustom
        '
        Me.DocTypeCheckedListCustom.FormattingEnabled = True
        Me.DocTypeCheckedListCustom.Location = New System.Drawing.Point(1, 1)
        Me.DocTypeCheckedListCustom.MultiColumn = True
        Me.DocTypeCheckedListCustom.Name = "DocTypeCheckedListCustom"
        Me.DocTypeCheckedListCustom.Size = New System.Drawing.Size(273, 139)
        Me.DocTypeCheckedListCustom.TabIndex = 0
        '
        'txt_reference
        '
        Me.txt_reference.Location = New System.Drawing.Point(106, 302)
        Me.txt_reference.Name = "txt_reference"
        Me.txt_reference.Size = New System.Drawing.Size(130, 20)
        Me.txt_reference.TabIndex = 33
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label2.Location = New System.Drawing.Point(4, 305)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(70, 13)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Reference:"
        '
        'cmb_printWith
        '
        Me.cmb_printWith.FormattingEnabled = True
        Me.cmb_printWith.Location = New System.Drawing.Point(106, 277)
        Me.cmb_printWith.Name = "cmb_printWith"
        Me.cmb_printWith.Size = New System.Drawing.Size(130, 21)
        Me.cmb_printWith.TabIndex = 31
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 280)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Print With:"
        '
        'PbDocType
        '
        Me.PbDocType.Image = My.Resources.Resources.MandatorySign
        Me.PbDocType.Location = New System.Drawing.Point(119, 8)
        Me.PbDocType.Name = "PbDocType"
        Me.PbDocType.Size = New System.Drawing.Size(18, 13)
        Me.PbDocType.TabIndex = 29
        Me.PbDocType.TabStop = False
        '
        'lblDocType
        '
        Me.lblDocType.AutoSize = True
        Me.lblDocType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblDocType.Location = New System.Drawing.Point(7, 8)
        Me.lblDocType.Name = "lblDocType"
        Me.lblDocType.Size = New System.Drawing.Size(106, 13)
        Me.lblDocType.TabIndex = 28
        Me.lblDocType.Text = "Select Doc Type:"
        '
        'PbFileMandIcon
        '
        Me.PbFileMandIcon.Image = My.Resources.Resources.MandatorySign
        Me.PbFileMandIcon.Location = New System.Drawing.Point(43, 205)
        Me.PbFileMandIcon.Name = "PbFileMandIcon"
        Me.PbFileMandIcon.Size = New System.Drawing.Size(18, 13)
        Me.PbFileMandIcon.TabIndex = 26
        Me.PbFileMandIcon.TabStop = False
        '
        'bgw_SqlSearch
        '
        Me.bgw_SqlSearch.WorkerReportsProgress = True
        Me.bgw_SqlSearch.WorkerSupportsCancellation = True
        '
        'bgw_Open
        '
        Me.bgw_Open.WorkerReportsProgress = True
        Me.bgw_Open.WorkerSupportsCancellation = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ClientSize = New System.Drawing.Size(1025, 777)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.DgViewAttachment)
        Me.Controls.Add(Me.lblAttachFile)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.FilesCheckedList)
        Me.Controls.Add(Me.lblHeader)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(1041, 815)
        Me.MinimumSize = New System.Drawing.Size(1041, 815)
        Me.Name = "Form1"
        Me.Text = "Upload Files"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.PicBoxPanel.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.DgViewAttachment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.AxAcroPDF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitNumFromPage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitNumToPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.tcDocType.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        CType(Me.PbDocType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PbFileMandIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
