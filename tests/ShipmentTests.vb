''' <summary>Finding a shipment file and choosing what to attach to it.</summary>
Public Class ShipmentTests

    ''' <summary>
    ''' The search runs in the background. It is over once the title no longer says "Searching" and
    ''' the grid has a data source.
    ''' </summary>
    Private Shared Sub Search(ByVal ui As Ui)
        ui.Form.btnSearch.PerformClick()
        ui.WaitFor(Function() Not ui.Form.Text.Contains("Searching") AndAlso ui.Form.DgView.DataSource IsNot Nothing, "the search")
    End Sub

    Private Shared Function Column(ByVal grid As DataGridView, ByVal name As String) As Integer
        ' Column names are compared case-insensitively. First throws if no column matches.
        Return grid.Columns.Cast(Of DataGridViewColumn)().First(Function(c) c.Name.ToLower() = name.ToLower()).Index
    End Function

    ''' <summary>Clicks the Select check box of a row: the click sets the cell's edit value.</summary>
    Private Shared Sub ClickCheckBox(ByVal grid As DataGridView, ByVal row As Integer, ByVal value As Boolean)
        ' Making the check box cell current lets its edit value be set through
        ' IDataGridViewEditingCell.
        grid.CurrentCell = grid.Rows(row).Cells("chk")
        CType(grid.CurrentCell, IDataGridViewEditingCell).EditingCellFormattedValue = value
        ' Marks the edit as pending, as a real click does, before the click event is raised.
        grid.NotifyCurrentCellDirty(True)
        Ui.Raise(grid, "OnCellContentClick", New DataGridViewCellEventArgs(grid.CurrentCell.ColumnIndex, row))
    End Sub

    ''' <summary>
    ''' Returns the tab titles in order, which shows which doc-type lists the department offers.
    ''' </summary>
    Private Shared Function Tabs(ByVal f As OutlookAttachment.Form1) As String()
        Return f.tcDocType.TabPages.Cast(Of TabPage)().Select(Function(t) t.Text).ToArray()
    End Function

    <Fact>
    Public Sub SearchListsTheDepartmentsFilesOfTheImporter()
        Ui.Shipment(30010, "30010001")
        ' The second file belongs to importer C300, so it must drop out of a search for C100.
        Ui.Shipment(30020, "30020001", "C300")
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   f.cmbDepartment.SelectedValue = "AI"
                   f.txtImporterCode.Text = "Acme Imports -(C100)"
                   ' The importer text uses the "Name -(Code)" form, and Enter accepts it before
                   ' searching.
                   Ui.Raise(f.txtImporterCode, "OnKeyDown", New KeyEventArgs(Keys.Enter))
                   Search(ui)
                   Assert.Equal("Select", f.DgView.Columns(0).HeaderText)
                   Assert.Equal({"chk", "ShpNo", "AWB", "Dep", "Importer", "Origin", "Supplier", "WbType"}, f.DgView.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name))
                   Dim numbers = f.DgView.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CLng(r.Cells("ShpNo").Value)).ToList()
                   Assert.Contains(30010L, numbers)
                   ' 30020 is in the same department but has a different importer, so the grid
                   ' leaves it out.
                   Assert.DoesNotContain(30020L, numbers)
                   Assert.Empty(ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub SearchRefusesLongPeriodsWithoutImporterAndNoDepartment()
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   ' A start date 91 days back is over the three-month limit, giving the first
                   ' message.
                   f.FromOpenDateTime.Value = Date.Today.AddDays(-91)
                   f.btnSearch.PerformClick()
                   f.FromOpenDateTime.Value = Date.Today.AddDays(-7)
                   ' Seven days back is within the limit, but with no department selected the
                   ' search is refused a second time.
                   f.cmbDepartment.SelectedIndex = -1
                   f.btnSearch.PerformClick()
                   Assert.Equal({"Date diff is limited to maximum 3 months", "Fill Departmnet"}, ui.Messages)
                   ' Neither click binds the grid.
                   Assert.Null(f.DgView.DataSource)
               End Sub)
    End Sub

    <Fact>
    Public Sub PickingAFileFillsItAndItsTabsAndUncheckingClearsIt()
        Ui.Shipment(40010, "40010001")
        Ui.Sql("INSERT INTO Tbl_005_Amilut (ShipmentNumber, OpenDate, SugHovala_102, CustomerCode, WaybillNumber) VALUES (40020, getdate(), '4', 'C100', '40020001')")
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   f.cmbDepartment.SelectedValue = "AI"
                   Search(ui)
                   Dim row = f.DgView.Rows.Cast(Of DataGridViewRow)().First(Function(r) CLng(r.Cells("ShpNo").Value) = 40010).Index
                   ClickCheckBox(f.DgView, row, True)
                   ' Checking the row copies its file and waybill numbers and shows the Common and
                   ' All tabs.
                   Assert.Equal({"40010", "40010001"}, {f.ShipmentNumber.Text, f.WaybillNumber.Text})
                   Assert.Equal({"Common", "All"}, Tabs(f))
                   Assert.NotNull(f.DgViewAttachment.DataSource)
                   ClickCheckBox(f.DgView, row, False)
                   ' Unchecking the same row clears both fields again.
                   Assert.Equal({"", ""}, {f.ShipmentNumber.Text, f.WaybillNumber.Text})

                   f.cmbDepartment.SelectedValue = "AM"
                   Search(ui)
                   ClickCheckBox(f.DgView, 0, True)
                   Assert.Equal("40020", f.ShipmentNumber.Text)
                   ' In department AM, the file brings only the Custom tab.
                   Assert.Equal({"Custom"}, Tabs(f))
               End Sub)
    End Sub

    <Fact>
    Public Sub LookUpByFileOrWaybillFillsTheOther()
        Ui.Shipment(50010, "50010001")
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   f.ShipmentNumber.Text = "50010"
                   Ui.PressEnter(f.ShipmentNumber)
                   ' The look-up by file number runs in the background, so the test waits for the
                   ' waybill to arrive.
                   ui.WaitFor(Function() f.WaybillNumber.Text <> "", "the look-up by file")
                   Assert.Equal("50010001", f.WaybillNumber.Text)
                   f.ShipmentNumber.Text = ""
                   ' The waybill is typed with a dash, yet it must find the file stored as
                   ' "50010001".
                   f.WaybillNumber.Text = "5001-0001"
                   ' Leaving the waybill box, not pressing Enter, starts the look-up in this
                   ' direction.
                   Ui.Raise(f.WaybillNumber, "OnLeave", EventArgs.Empty)
                   ui.WaitFor(Function() f.ShipmentNumber.Text <> "", "the look-up by waybill")
                   Assert.Equal("50010", f.ShipmentNumber.Text)
                   Assert.Empty(ui.Messages)
               End Sub)
    End Sub

    <Fact>
    Public Sub LookUpRefusesBadAndUnknownFileNumbers()
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   f.ShipmentNumber.Text = "12a"
                   Ui.PressEnter(f.ShipmentNumber)
                   ' A number that is not numeric is cleared and refused with the first message.
                   Assert.Equal("", f.ShipmentNumber.Text)
                   f.ShipmentNumber.Text = "59999"
                   Ui.PressEnter(f.ShipmentNumber)
                   ' The unknown number is looked up in the background, so the test waits for the
                   ' second message.
                   ui.WaitFor(Function() ui.Messages.Count = 2, "the look-up")
                   Assert.Equal({"Invalid File Number", "ShipmentNumber :59999 Not Exsist"}, ui.Messages)
                   ' A number the database cannot take: its error is shown, not the last result.
                   f.ShipmentNumber.Text = "1.5"
                   Ui.PressEnter(f.ShipmentNumber)
                   ui.WaitFor(Function() ui.Messages.Count = 3, "the failed look-up")
                   ' The third message must be the database's own error, not a repeat of the
                   ' not-found message.
                   Assert.DoesNotContain("Not Exsist", ui.Messages(2))
               End Sub)
    End Sub

    <Fact>
    Public Sub OneDocTypeIsCheckedPerTabAndSwitchingTabsClearsIt()
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   Ui.Check(f.DocTypeCheckedListCommon, "Packing List")
                   ' Checking a second item unchecks the first, so at most one doc type stays
                   ' checked in a list.
                   Assert.Equal({"Packing List"}, f.DocTypeCheckedListCommon.CheckedItems.Cast(Of String)())
                   ' The private sDocType field is read through reflection and must hold "2" after
                   ' Packing List is picked.
                   Assert.Equal("2", GetType(OutlookAttachment.Form1).GetField("sDocType", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                   f.tcDocType.SelectedIndex = 1
                   f.tcDocType.SelectedIndex = 0
                   ' Switching to the other tab and back clears the check.
                   Assert.Empty(f.DocTypeCheckedListCommon.CheckedItems)
                   f.cmbDepartment.SelectedIndex = 1
                   ' The second department shows only the Custom tab, and the first brings back
                   ' Common and All.
                   Assert.Equal({"Custom"}, Tabs(f))
                   f.cmbDepartment.SelectedIndex = 0
                   Assert.Equal({"Common", "All"}, Tabs(f))
               End Sub)
    End Sub

    <Fact>
    Public Sub PrintWithFollowsTheCustomersDefault()
        Ui.Shipment(70010, "70010001")
        Ui.Shipment(70020, "70020001", "C300")
        Ui.Run(Sub(ui)
                   Dim f = ui.Open()
                   Ui.Check(f.DocTypeCheckedListCommon, "Invoice")
                   f.ShipmentNumber.Text = "70010"
                   ' With Invoice checked, typing the C100 file number is enough (no Enter) to
                   ' select print-with value "2".
                   Assert.Equal("2", f.cmb_printWith.SelectedValue)
                   f.ShipmentNumber.Text = "70020"
                   ' For importer C300 the selection falls back to the first entry.
                   Assert.Equal(0, f.cmb_printWith.SelectedIndex)
               End Sub)
    End Sub
End Class
