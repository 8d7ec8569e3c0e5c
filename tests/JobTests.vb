''' <summary>One test a job of the form, as a user does it, read back from the database.</summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' Each test opens its own form here; xUnit makes a new instance of this class for every test
    ''' and calls Dispose after it, so no window outlives its test.
    ''' </summary>
    Private frm As OEUpdtSQT

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Nothing when a test failed before OpenForm returned.
        If frm IsNot Nothing Then frm.Dispose()
    End Sub

    ''' <summary>Enters a quotation for a customer with lines of item, quantity and rate, and saves it.</summary>
    Private Function SaveNew(ByVal customer As String, ByVal ParamArray lines() As (Item As String, Qty As String, Rate As String)) As String
        frm.cmdNew.PerformClick()
        frm.corrcode.Text = customer
        ' The lost-focus handler is raised directly because the form never has real focus;
        ' wrapping it in Answering with no answers also fails the test if any window opens.
        Answering(Sub() Raise(frm.corrcode, "OnLostFocus", EventArgs.Empty))
        For Each line In lines
            frm.BAdd.PerformClick()
            ' The line BAdd just added is taken to be the grid's last row.
            Dim row = frm.DataGridView1.Rows.Count - 1
            Enter(frm, row, "itemcode", line.Item)
            Enter(frm, row, "qty", line.Qty)
            Enter(frm, row, "rate", line.Rate)
        Next
        ' Any message the save shows fails the test, as no answer is given; the number returned is
        ' the one the form shows afterwards.
        Answering(Sub() frm.cmdSav.PerformClick())
        Return frm.vochno.Text
    End Function

    <Fact>
    Public Sub StartShowsABlankQuotationWithTheRightsGiven()
        ' With rights "AP" the test expects New, Copy and the first print to be open, and Edit,
        ' Delete, Save and the customer box to stay locked.
        frm = OpenForm("AP")
        Assert.Equal("QT", frm.vochtype.Text)
        Assert.Equal("", frm.vochno.Text)
        Assert.Equal(Today, frm.vochdate.Value.Date)
        ' The names come from rows the test database must already hold, since OpenForm empties
        ' only glmast, ictran and gltran.
        Assert.Equal({"General Supply", "Warehouse Fit-out"}, frm.projdesc.Items.Cast(Of DataRowView).Select(Function(r) r("projdesc").ToString))
        Assert.Equal(16, frm.DataGridView1.Columns.Count)
        Assert.True(frm.cmdNew.Enabled And frm.cmdCopy.Enabled And frm.cmdPrvw1.Enabled)
        Assert.False(frm.cmdEdt.Enabled Or frm.cmdDel.Enabled Or frm.cmdSav.Enabled Or frm.corrcode.Enabled)
    End Sub

    <Fact>
    Public Sub NewOpensABlankQuotationForEntry()
        frm = OpenForm()
        frm.cmdNew.PerformClick()
        ' The placeholder stands until a save gives the quotation its real number.
        Assert.Equal("**NEW**", frm.vochno.Text)
        Assert.True(frm.corrcode.Enabled And frm.BAdd.Enabled And frm.cmdSav.Enabled And Not frm.DataGridView1.ReadOnly)
        Assert.False(frm.cmdNew.Enabled)
    End Sub

    <Fact>
    Public Sub SaveStoresANewNumberHeaderAndLines()
        frm = OpenForm()
        Dim number = SaveNew("C001", ("I001", "2", "100"), ("I002", "3", "10.5"))
        ' The number is the month's yyMM prefix followed by a four-digit serial, as in the rows
        ' ModuleTests inserts; the serial is 0001 because OpenForm emptied glmast.
        Assert.Equal(Format(Today, "yyMM") & "0001", number)
        Dim header = Rows("select * from glmast where vochno=@p0", number).Rows(0)
        ' Filled from customer C001 when the box was left, not typed.
        Assert.Equal("Acme Builders", header("custname"))
        ' The entering user comes from sUserId, which OpenForm set.
        Assert.Equal("TESTER", header("entruser"))
        Dim lines = Rows("select itemcode,qty,rate,amount,netamnt from ictran where vochno=@p0 order by tranno", number)
        Assert.Equal({"I001", "I002"}, lines.Rows.Cast(Of DataRow).Select(Function(r) r("itemcode").ToString))
        ' 3 × 10.5 = 31.5, and with no discount or tax entered the net equals the amount.
        Assert.Equal(31.5D, CDec(lines.Rows(1)("netamnt")))
        Assert.False(frm.cmdSav.Enabled)
        ' The total is 2 × 100 + 31.5 = 231.5, shown without trailing zeros.
        Assert.Equal("231.5", frm.tnetamnt.Text)
    End Sub

    <Fact>
    Public Sub CustomerIdFillsTheCustomerOrSaysItIsInvalid()
        frm = OpenForm()
        frm.cmdNew.PerformClick()
        frm.corrcode.Text = "C002"
        ' A known code fills name, address, phone and e-mail without any window.
        Raise(frm.corrcode, "OnLostFocus", EventArgs.Empty)
        Assert.Equal({"Blue Harbour Ltd", "2 Second Avenue", "021-555-0102", "orders@blueharbour.example"}, {frm.custname.Text, frm.address.Text, frm.telno.Text, frm.emailid.Text})
        frm.corrcode.Text = "NOPE"
        ' An unknown code shows a message box, answered with OK; its text is the only thing said.
        Dim said = Answering(Sub() Raise(frm.corrcode, "OnLostFocus", EventArgs.Empty), "OK")
        Assert.StartsWith("Invalid Code", said.Single())
        frm.corrcode.Text = ""
        ' The help button opens a pick list; Pick chooses the row whose first cell holds C001.
        Answering(Sub() frm.h_corrcode.PerformClick(), Pick("C001"))
        Assert.Equal("C001", frm.corrcode.Text)
        ' F2 in the box opens the same list.
        Answering(Sub() Raise(frm.corrcode, "OnKeyDown", New KeyEventArgs(Keys.F2)), Pick("C002"))
        Assert.Equal("C002", frm.corrcode.Text)
        ' The CType gives the lambda the Action(Of Form) type that Answering casts to; passed bare
        ' as Object it would get another delegate type. Closing the list without a choice is
        ' expected to leave the box as it was.
        Answering(Sub() frm.h_corrcode.PerformClick(), CType(Sub(dlg As Form) dlg.Close(), Action(Of Form)))
        Assert.Equal("C002", frm.corrcode.Text)
    End Sub

    <Fact>
    Public Sub LinesTakeItemsFromTheListAndComputeTheirAmounts()
        frm = OpenForm()
        frm.cmdNew.PerformClick()
        frm.BAdd.PerformClick()
        frm.BAdd.PerformClick()
        ' A valid code fills the line's description and packing unit.
        Enter(frm, 0, "itemcode", "I001")
        Assert.Equal({"Steel Bracket", "PCS"}, {frm.DataGridView1.Rows(0).Cells("itemdesc").Value, frm.DataGridView1.Rows(0).Cells("pkngunit").Value})
        ' Unlike the customer box, a bad item code opens no window: the test expects the message
        ' in txtMessage.
        Enter(frm, 1, "itemcode", "XX")
        Assert.StartsWith("Invalid Code", frm.txtMessage.Text)
        ' Typing "?" as the code opens the item pick list.
        Answering(Sub() Enter(frm, 1, "itemcode", "?"), Pick("I002"))
        Assert.Equal("Copper Cable 2.5mm", frm.DataGridView1.Rows(1).Cells("itemdesc").Value)
        frm.DataGridView1.CurrentCell = frm.DataGridView1.Rows(1).Cells("itemcode")
        ' F2 on the grid opens the list for the current item code cell.
        Answering(Sub() Raise(frm.DataGridView1, "OnKeyDown", New KeyEventArgs(Keys.F2)), Pick("I001"))
        Assert.Equal("I001", frm.DataGridView1.Rows(1).Cells("itemcode").Value)
        frm.DataGridView1.CurrentCell = frm.DataGridView1.Rows(1).Cells("h_itemcode")
        ' Column 4, row 1 are the indexes of the help cell just made current, so the click event
        ' agrees with CurrentCell.
        Answering(Sub() Raise(frm.DataGridView1, "OnCellClick", New DataGridViewCellEventArgs(4, 1)), Pick("I002"))
        Assert.Equal("ROLL", frm.DataGridView1.Rows(1).Cells("pkngunit").Value)
        ' 200 less 5% (10) is 190; 17% tax on it is 32.3, and the net 222.3.
        Enter(frm, 0, "discpct", "5")
        Enter(frm, 0, "staxpct", "17")
        ' Percentages go in before quantity and rate, so the test expects a line's amounts to be
        ' worked out again whenever any of these cells changes.
        Enter(frm, 0, "qty", "2")
        Enter(frm, 0, "rate", "100")
        Enter(frm, 1, "qty", "1")
        Enter(frm, 1, "rate", "50")
        Dim line = frm.DataGridView1.Rows(0)
        ' Val reads each cell whether it holds text or a number.
        Assert.Equal({200.0, 10.0, 32.3, 222.3}, {"amount", "discamnt", "staxamnt", "netamnt"}.Select(Function(c) Val(line.Cells(c).Value)))
        Assert.Equal({"250", "10", "32.3", "272.3"}, {frm.tamount.Text, frm.tdiscamnt.Text, frm.tstaxamnt.Text, frm.tnetamnt.Text})
        frm.DataGridView1.CurrentCell = frm.DataGridView1.Rows(0).Cells("itemcode")
        ' Deleting the first line leaves only the 50 line, so the totals fall to it.
        frm.BDel.PerformClick()
        Assert.Equal(1, frm.DataGridView1.Rows.Count)
        Assert.Equal("50", frm.tnetamnt.Text)
    End Sub

    <Fact>
    Public Sub EditSavesChangesUnderTheSameNumber()
        frm = OpenForm()
        Dim number = SaveNew("C001", ("I001", "2", "100"), ("I002", "3", "10"))
        frm.cmdEdt.PerformClick()
        frm.remarks.Text = "Revised"
        ' Values with apostrophes are expected to be saved and read back unchanged.
        frm.custname.Text = "O'Neil Builders"
        ' Key 2 is expected to select the project listed second.
        frm.projdesc.SelectedValue = 2
        frm.DataGridView1.CurrentCell = frm.DataGridView1.Rows(0).Cells("itemcode")
        frm.BDel.PerformClick()
        ' After the delete, the I002 line has moved up to row 0.
        Enter(frm, 0, "itemdesc", "Cable for Smith's site")
        Answering(Sub() frm.cmdSav.PerformClick())
        Assert.Equal(number, frm.vochno.Text)
        Assert.Equal("Revised", Rows("select remarks from glmast where vochno=@p0", number).Rows(0)(0))
        Assert.Equal({"O'Neil Builders", "Cable for Smith's site"}, {frm.custname.Text, frm.DataGridView1.Rows(0).Cells("itemdesc").Value})
        Assert.Equal("Warehouse Fit-out", frm.projdesc.Text)
        ' Only I002 is stored, so the save replaces the quotation's lines rather than adding to
        ' them.
        Assert.Equal({"I002"}, Rows("select itemcode from ictran where vochno=@p0", number).Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString))
    End Sub

    <Fact>
    Public Sub UndoShowsTheStoredQuotationAgain()
        frm = OpenForm()
        SaveNew("C001", ("I001", "2", "100"))
        frm.cmdEdt.PerformClick()
        frm.custname.Text = "Changed"
        frm.BAdd.PerformClick()
        ' Undo drops both the edited name and the added line, and leaves the form out of edit
        ' mode.
        frm.cmdRev.PerformClick()
        Assert.Equal("Acme Builders", frm.custname.Text)
        Assert.Equal(1, frm.DataGridView1.Rows.Count)
        Assert.True(frm.cmdEdt.Enabled And Not frm.cmdSav.Enabled)
    End Sub

    <Fact>
    Public Sub CancelMarksTheQuotationCancelledAfterYes()
        frm = OpenForm()
        Dim number = SaveNew("C001", ("I001", "2", "100"))
        ' Answering No keeps the quotation on screen.
        Answering(Sub() frm.cmdDel.PerformClick(), "No")
        Assert.Equal(number, frm.vochno.Text)
        ' Two boxes follow Yes: the question, then the notice that said(1) holds.
        Dim said = Answering(Sub() frm.cmdDel.PerformClick(), "Yes", "OK")
        Assert.StartsWith("Document Cancelled", said(1))
        Assert.Equal("", frm.vochno.Text)
        ' Both header and line are flagged as cancelled, not deleted; they are the only rows,
        ' since OpenForm emptied the tables.
        Assert.Equal({1, 1}, {Rows("select iscancel from glmast").Rows(0)(0), Rows("select iscancel from ictran").Rows(0)(0)})
        ' From the blank form, Next reaches the cancelled quotation, which shows its cancelled
        ' mark.
        frm.cmdNext.PerformClick()
        Assert.Equal(number, frm.vochno.Text)
        Assert.True(frm.isCancel.Visible)
    End Sub

    <Fact>
    Public Sub CopyKeepsTheQuotationAndSavesItUnderANewNumber()
        frm = OpenForm()
        Dim first = SaveNew("C002", ("I001", "2", "100"), ("I002", "1", "5"))
        ' Copy keeps the customer and lines but drops the number until it is saved.
        frm.cmdCopy.PerformClick()
        Assert.Equal("**NEW**", frm.vochno.Text)
        Assert.Equal("Blue Harbour Ltd", frm.custname.Text)
        Answering(Sub() frm.cmdSav.PerformClick())
        Assert.NotEqual(first, frm.vochno.Text)
        ' Both lines of the first quotation are stored again under the new number.
        Assert.Equal(2, Rows("select * from ictran where vochno=@p0", frm.vochno.Text).Rows.Count)
        Assert.Equal("C002", Rows("select corrcode from glmast where vochno=@p0", frm.vochno.Text).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PreviousAndNextWalkTheQuotationsByNumber()
        frm = OpenForm()
        Dim first = SaveNew("C001", ("I001", "1", "1"))
        Dim second = SaveNew("C002", ("I001", "1", "1"))
        frm.cmdPrev.PerformClick()
        Assert.Equal(first, frm.vochno.Text)
        Assert.Equal("Acme Builders", frm.custname.Text)
        ' With no earlier quotation, Prev stays on the first.
        frm.cmdPrev.PerformClick()
        Assert.Equal(first, frm.vochno.Text)
        frm.cmdNext.PerformClick()
        Assert.Equal(second, frm.vochno.Text)
    End Sub

    <Fact>
    Public Sub ListViewFiltersTheQuotationsAndOpensOne()
        frm = OpenForm()
        Dim first = SaveNew("C001", ("I001", "1", "1"), ("I002", "1", "1"))
        Dim second = SaveNew("C002", ("I002", "1", "1"))
        ' Opening the list tab fills FindGrid.
        frm.TabControl1.SelectedTab = frm.TabPage2
        ' Three rows: one for each line, two from the first quotation and one from the second; the
        ' grid's blank new row is not counted.
        Assert.Equal(3, frm.FindGrid.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        For Each box In {(frm.FindAcct, "Acme"), (frm.Findacctcode, "C001"), (frm.FindItem, "Steel"), (frm.finditemcode, "I001"), (frm.findvochno, first)}
            box.Item1.Text = box.Item2
            ' Each box alone narrows the list to the first quotation, whose number is in cell 1;
            ' it is cleared before the next box.
            Assert.All(frm.FindGrid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow), Sub(r) Assert.Equal(first, r.Cells(1).Value))
            box.Item1.Text = ""
        Next
        frm.findvochno.Text = second
        frm.FindGrid.Rows(0).Selected = True
        ' Double-clicking the selected row opens that quotation on the entry tab.
        Raise(frm.FindGrid, "OnDoubleClick", EventArgs.Empty)
        Assert.Same(frm.TabPage1, frm.TabControl1.SelectedTab)
        Assert.Equal(second, frm.vochno.Text)
    End Sub

    <Fact>
    Public Sub SaveRecomputesEachLinesNetFromItsAmounts()
        frm = OpenForm()
        frm.cmdNew.PerformClick()
        frm.BAdd.PerformClick()
        Enter(frm, 0, "itemcode", "I001")
        Enter(frm, 0, "qty", "2")
        Enter(frm, 0, "rate", "100")
        ' A typed net is expected to be ignored: the save stores 2 × 100 = 200.
        Enter(frm, 0, "netamnt", "999")
        Answering(Sub() frm.cmdSav.PerformClick())
        Assert.Equal(200D, CDec(Rows("select netamnt from ictran").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub NumberCellsTakeDigitsAndOneDecimalPointOnly()
        frm = OpenForm()
        frm.cmdNew.PerformClick()
        frm.BAdd.PerformClick()
        ' True means the handler refused the key by setting Handled; the key never changes the
        ' text, so the tests set the text by hand.
        Dim refused = Function(key As Char)
                          Dim e As New KeyPressEventArgs(key)
                          Raise(frm.DataGridView1.EditingControl, "OnKeyPress", e)
                          Return e.Handled
                      End Function
        frm.DataGridView1.CurrentCell = frm.DataGridView1.Rows(0).Cells("qty")
        ' BeginEdit creates the text box that key presses go to.
        frm.DataGridView1.BeginEdit(True)
        frm.DataGridView1.EditingControl.Text = "1"
        ' With "1" in the cell a letter is refused, while a digit and a first decimal point are
        ' taken.
        Assert.Equal({True, False, False}, {refused("a"c), refused("7"c), refused("."c)})
        frm.DataGridView1.EditingControl.Text = "1.5"
        Assert.True(refused("."c))
        frm.DataGridView1.EndEdit()
        frm.DataGridView1.CurrentCell = frm.DataGridView1.Rows(0).Cells("itemcode")
        frm.DataGridView1.BeginEdit(True)
        ' The item code cell takes letters: only number cells are filtered.
        Assert.False(refused("a"c))
    End Sub

    <Fact>
    Public Sub PrintsShowTheirOwnReportOfTheSavedQuotation()
        frm = OpenForm()
        ' Before any save there is nothing to print, and a message says so.
        Assert.Equal({"Data not exist for selected criteria"}, Answering(Sub() frm.cmdPrvw1.PerformClick(), "OK"))
        SaveNew("C001", ("I001", "2", "100"), ("I002", "1", "5"))
        For Each printout In {(frm.cmdPrvw1, "OEPrntSQTAA"), (frm.cmdPrvw2, "OEPrntSQTSurv"), (frm.cmdPrvw3, "OEPrntSQTLH")}
            Dim heading = "", report As DataTable = Nothing
            ' The window is ShowCrystal; the stub viewer puts its heading in a label and its data
            ' in a grid.
            Answering(Sub() printout.Item1.PerformClick(), CType(Sub(dlg As Form)
                                                                   heading = Find(Of Label)(dlg).Text
                                                                   report = Find(Of DataGridView)(dlg).DataSource
                                                               End Sub, Action(Of Form)))
            ' The stub's heading starts with the report's class name, so each button must use its
            ' own report.
            Assert.StartsWith(printout.Item2, heading)
            ' Parameter 2 carries the user id that OpenForm set.
            Assert.Contains("Parameter 2: TESTER", heading)
            Assert.Equal({"I001", "I002"}, report.Rows.Cast(Of DataRow).Select(Function(r) r("itemcode").ToString))
            ' The report's PrtyName column holds the customer name taken from C001.
            Assert.Equal("Acme Builders", report.Rows(0)("PrtyName"))
        Next
    End Sub

    <Fact>
    Public Sub SalesOrderOpensTheSalesOrderModuleWithTheQuotationLinked()
        frm = OpenForm()
        Dim number = SaveNew("C001", ("I001", "1", "1"))
        Dim tags As String() = Nothing
        ' The Sales Order stub lists each tag it is handed and takes its caption from MDES.
        Dim said = Answering(Sub() frm.cmdSOrd.PerformClick(), CType(Sub(dlg As Form) tags = Find(Of ListBox)(dlg).Items.Cast(Of String).ToArray(), Action(Of Form)))
        Assert.Equal("Sales Order", said.Single())
        ' The link is the document type QT followed by the quotation's number.
        Assert.Contains("LINKDOC = QT" & number, tags)
        ' The connection string is handed on unchanged.
        Assert.Contains("CSTR = " & ConnStr, tags)
    End Sub
End Class
