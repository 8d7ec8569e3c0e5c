' Supports a voucher entry form whose line grid validates location and item codes against master
' tables, fills item details, recalculates each line's amount, discount, tax and net, and keeps
' the footer totals current through RefrTotal. Grid edits act only while AddMode is above zero,
' and every such edit or row deletion ends with a full re-total. RefrPrnt reads the saved
' voucher's header and lines into one flat table, with company and party text inlined as literal
' columns. It then shows that table in a Crystal Reports viewer using one of three report layouts.
' Other handlers open a linked sales order module through ExecDLL, and load a voucher picked in
' the find grid.
Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. O'Neil
    ''' becomes O''Neil; a Nothing value gives an empty string through Convert.ToString.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Work depends on the uppercased name of the edited column, and nothing happens unless AddMode
    ''' is above zero; the totals are refreshed after any edit in add mode, even when the grid is
    ''' read-only.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        If AddMode > 0 Then
            If Not DataGridView1.ReadOnly And DataGridView1.RowCount > 0 Then
                txtMessage.Text = " "
                With DataGridView1
                    ' Typing "?" opens the help lookup, and its result replaces the cell before
                    ' the code is checked against the table.
                    If UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "LOCACODE" Then
                        If DataGridView1.CurrentRow.Cells("locacode").Value = "?" Then DataGridView1.CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", "")
                        ' A location counts as usable when its cancel and inactive flags are null
                        ' or not positive.
                        mQuery = "Select * from icloca "
                        mQuery += "where (iscancel is null or iscancel<=0) "
                        mQuery += "and (inactive is null or inactive<=0) "
                        mQuery += "and locacode='" & SqlText(DataGridView1.CurrentRow.Cells("locacode").Value) & "' "
                        Dim ds As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                        txtMessage.Text = " "
                        ' With no match, the error is raised only for a non-blank code, so
                        ' clearing the cell is accepted silently.
                        If ds.Rows.Count <= 0 Then
                            If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 Then
                                txtMessage.Text = "Invalid Code, please enter a valid one!"
                                .CurrentCell.Selected = True
                                Beep()
                            End If
                        Else
                            If IsDBNull(ds.Rows(0)("locacode")) Then
                                If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                                    txtMessage.Text = "Invalid Code, please enter a valid one!"
                                    .CurrentCell.Selected = True
                                    Beep()
                                End If
                            End If
                        End If
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "ITEMCODE" Then
                        If DataGridView1.CurrentRow.Cells("itemcode").Value = "?" Then DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", "")
                        mQuery = "Select a.* "
                        mQuery += "from icitems a "
                        mQuery += "where (a.iscancel is null or a.iscancel<=0) "
                        mQuery += "and (a.inactive is null or a.inactive<=0) "
                        mQuery += "and a.itemcode='" & SqlText(DataGridView1.CurrentRow.Cells("itemcode").Value) & "' "
                        Dim ds As DataTable = getdata(dsnCompType, dsnCompStr, mQuery)
                        txtMessage.Text = " "
                        ' Item details are blanked before the lookup result is applied, so an
                        ' unknown or cleared code leaves no description or pack data from the
                        ' previous item.
                        DataGridView1.CurrentRow.Cells("itemdesc").Value = " "
                        DataGridView1.CurrentRow.Cells("packsize").Value = 0
                        DataGridView1.CurrentRow.Cells("pkngunit").Value = ""
                        If ds.Rows.Count <= 0 Then
                            If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 Then
                                txtMessage.Text = "Invalid Code, please enter a valid one!"
                                .CurrentCell.Selected = True
                                Beep()
                            End If
                        Else
                            If IsDBNull(ds.Rows(0)("itemcode")) Then
                                If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                                    txtMessage.Text = "Invalid Code, please enter a valid one!"
                                    .CurrentCell.Selected = True
                                    Beep()
                                End If
                            Else
                                ' Null columns become an empty string or zero, so the cells never
                                ' hold DBNull.
                                DataGridView1.CurrentRow.Cells("itemdesc").Value = IIf(IsDBNull(ds.Rows(0)("ItemDesc")), "", ds.Rows(0)("ItemDesc"))
                                DataGridView1.CurrentRow.Cells("packsize").Value = IIf(IsDBNull(ds.Rows(0)("packsize")), 0, ds.Rows(0)("packsize"))
                                DataGridView1.CurrentRow.Cells("pkngunit").Value = IIf(IsDBNull(ds.Rows(0)("pkngunit")), "", ds.Rows(0)("pkngunit"))
                            End If
                        End If
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "QTY" Then
                        ' The chain runs amount, discount, tax, net, because each step reads the
                        ' cell written before it. If calcDiv gives pct/100, then qty 10 at rate
                        ' 12.5 gives amount 125; 5% discount gives 6.25, rounded to whole units as
                        ' 6. 17% tax on 119 is 20.23, and net is 139.23. Val turns non-numeric
                        ' text into 0.
                        DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                        DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                        DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 2)
                        DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "RATE" Then
                        ' A rate change needs the same full chain as a quantity change, since the
                        ' amount feeds every later figure.
                        DataGridView1.CurrentRow.Cells("amount").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("qty").Value) * Val(DataGridView1.CurrentRow.Cells("rate").Value), 2)
                        DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                        DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 2)
                        DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "AMOUNT" Then
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "DISCPCT" Then
                        ' The amount is kept as it stands, and only discount, tax and net are
                        ' rebuilt. Direct edits to amount, discount amount, tax amount or net
                        ' start no recalculation.
                        DataGridView1.CurrentRow.Cells("discamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) * calcDiv(Val(DataGridView1.CurrentRow.Cells("discpct").Value), 100), 0)
                        DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 2)
                        DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "DISCAMNT" Then
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "STAXPCT" Then
                        ' The discount already in the row is kept, so only tax on (amount minus
                        ' discount) and the net are refreshed.
                        DataGridView1.CurrentRow.Cells("staxamnt").Value = Math.Round((Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value)) * calcDiv(Val(DataGridView1.CurrentRow.Cells("staxpct").Value), 100), 2)
                        DataGridView1.CurrentRow.Cells("netamnt").Value = Math.Round(Val(DataGridView1.CurrentRow.Cells("amount").Value) - Val(DataGridView1.CurrentRow.Cells("discamnt").Value) + Val(DataGridView1.CurrentRow.Cells("staxamnt").Value), 2)
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "STAXAMNT" Then
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "NETAMNT" Then
                    End If
                End With
            End If
            ' Re-totalling here covers every column, including the ones whose branches above do
            ' nothing.
            RefrTotal()
        End If
    End Sub

    ''' <summary>
    ''' Removing a row changes the sums, so the footer is rebuilt from the remaining rows.
    ''' </summary>
    Private Sub DataGridView1_UserDeletedRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles DataGridView1.UserDeletedRow
        RefrTotal()
    End Sub

    ''' <summary>
    ''' Rebuilds the footer totals from zero on each call rather than adjusting them. Errors are
    ''' passed over, so a row whose cells can't be read adds nothing. mtranno ends as the number of
    ''' grid rows counted, which includes the uncommitted new row when the grid allows adding rows.
    ''' </summary>
    Private Sub RefrTotal()
        On Error Resume Next
        tamount.Text = 0
        tdiscamnt.Text = 0
        tstaxamnt.Text = 0
        tnetamnt.Text = 0
        mtranno = 0
        For I As Integer = 0 To DataGridView1.Rows.Count - 1
            mtranno = mtranno + 1
            tamount.Text = Val(tamount.Text) + Val(DataGridView1.Rows(I).Cells("amount").Value)
            tdiscamnt.Text = Val(tdiscamnt.Text) + Val(DataGridView1.Rows(I).Cells("discamnt").Value)
            tstaxamnt.Text = Val(tstaxamnt.Text) + Val(DataGridView1.Rows(I).Cells("staxamnt").Value)
        Next
        ' The net total comes from the summed amount, discount and tax, not from the lines'
        ' netamnt cells; totals of 125, 6 and 20.23 give 139.23.
        tnetamnt.Text = Val(tamount.Text) - Val(tdiscamnt.Text)
        tnetamnt.Text = Val(tnetamnt.Text) + Val(tstaxamnt.Text)
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Each preview button passes a layout number to RefrPrnt; this one selects layout 2.
    ''' </summary>
    Private Sub cmdPrvw2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrvw2.Click
        RefrPrnt(2)
    End Sub

    ''' <summary>
    ''' Layout 1.
    ''' </summary>
    Private Sub cmdPrvw1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrvw1.Click
        RefrPrnt(1)
    End Sub

    ''' <summary>
    ''' Layout 3, which is also the layout used for any value other than 1 or 2.
    ''' </summary>
    Private Sub cmdPrvw3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrvw3.Click
        RefrPrnt(3)
    End Sub

    ''' <summary>
    ''' Prints the voucher whose type and number are in the header boxes, so the record must already
    ''' be saved for the query to find it.
    ''' </summary>
    Private Sub RefrPrnt(ByVal destout As Integer)
        TabControl1.SelectedTab = TabPage1
        Me.Cursor = Cursors.AppStarting
        ' Company details and the party fields from the form are placed as quoted literals, so
        ' every result row carries them for the report header; each one passes through SqlText
        ' first.
        Dim mQuery As String = "select '" & SqlText(sCompName) & "' as distname,"
        mQuery += "'" & SqlText(sCompaddr) & "' as distaddr,'" & SqlText(sComptelno) & "' as disttel,"
        mQuery += "'' as url,'" & SqlText(sCompemailid) & "' as emailid,"
        mQuery += "'" & SqlText(sCompgstno) & "' as sregno,'" & SqlText(sCompntnno) & "' as ntnno,"
        mQuery += "a.vochtype,a.vochno,a.vochdate,a.refno,a.refdate,"
        mQuery += "'" & SqlText(Trim(custname.Text)) & "' as PrtyName,"
        mQuery += "'" & SqlText(Trim(address.Text)) & "' as PrtyAddr,'" & SqlText(Trim(telno.Text)) & "' as PrtyTel,' ' as PrtyGST,"
        mQuery += "'" & SqlText(Trim(contpers.Text)) & "' as PartyPIC,'" & SqlText(Trim(emailid.Text)) & "' as Prtyemail,"
        mQuery += "a.corrcode as PrtyCode,c.acctdesc as PrtyDesc,"
        mQuery += "a.footer2,a.footer3,a.footer4,a.footer5,a.cartamnt,"
        mQuery += "b.tranno,b.locacode,b.itemcode,b.remarks as itemdesc,d.packsize,d.modelno,d.itemprntname,d.itemdetail as footer1,"
        mQuery += "b.qty,d.pkngunit,b.rate,b.amount,b.discpct,b.discamnt,b.staxpct,b.staxamnt,b.netamnt,"
        mQuery += "a.cartcode as spercode,e.acctdesc as spername,isnull(a.cartamnt,0) as cartamnt "
        ' The nested left joins link the header to its lines by branch, type and number, then to
        ' the customer, the item and the account named by cartcode.
        mQuery += "from ((((glmast a "
        mQuery += "left join ictran b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno) "
        mQuery += "left join oecustomers c on c.acctcode=a.corrcode) "
        mQuery += "left join icitems d on d.itemcode=b.itemcode) "
        mQuery += "left join glaccts e on e.acctcode=a.cartcode) "
        ' With isnull, a missing cancel flag counts as 0; this includes the null line columns of a
        ' header without lines, so such a header still returns a row.
        mQuery += "where isnull(a.iscancel,0)<=0 and isnull(b.iscancel,0)<=0 "
        ' sBranCode goes into the query without quotes, so it has to be numeric text.
        mQuery += "and a.brancode=" & sBranCode & " and a.vochtype='" & SqlText(vochtype.Text) & "' "
        mQuery += "and a.vochno='" & SqlText(vochno.Text) & "' "
        Dim RepTable As DataTable
        RepTable = getdata(dsnCompType, dsnCompStr, mQuery)
        ' With no rows, the cursor is restored and the method exits before any report object is
        ' created.
        If RepTable.Rows.Count <= 0 Then
            Me.Cursor = Cursors.Default
            MsgBox("Data not exist for selected criteria")
            Exit Sub
        End If
        Me.Cursor = Cursors.Default
        Dim RptDoc As Object
        ' The report is late-bound as Object, so the data source, parameter and dispose calls are
        ' resolved at run time on whichever layout is chosen.
        If destout = 1 Then
            RptDoc = New OEPrntSQTAA
        ElseIf destout = 2 Then
            RptDoc = New OEPrntSQTSurv
        Else
            RptDoc = New OEPrntSQTLH
        End If
        RptDoc.SetDataSource(RepTable)
        ' Parameters are set by position 0 to 3 (company name, terms, user id, remarks), so their
        ' order must match the report's parameter order.
        RptDoc.SetParameterValue(0, sCompName)
        RptDoc.SetParameterValue(1, Trim(spterms.Text))
        RptDoc.SetParameterValue(2, Trim(userid.Text))
        RptDoc.SetParameterValue(3, Trim(remarks.Text))
        Me.Cursor = Cursors.Default
        ' ShowDialog blocks until the viewer closes, and only then are the viewer and the report
        ' disposed.
        Dim MyChild As New ShowCrystal
        With MyChild
            .CrystalReportViewer1.ReportSource = RptDoc
            .ShowDialog()
            .Dispose()
        End With
        RptDoc.Dispose()
    End Sub

    Private Sub corrcode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub Panel3_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    Private Sub cmdCreateSO_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Works only in view mode (AddMode not above zero). It packs connection, company, user, year
    ''' and access details into a tag-delimited string for the external form module.
    ''' </summary>
    Private Sub cmdSOrd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSOrd.Click
        If AddMode <= 0 Then
            Dim mRes, msg, FormName As String
            Dim errctr As Integer = 0
            msg = "" : errctr = 0 : FormName = "MODOEUPDTSOR"
            mstrPass = ""
            mstrPass = mstrPass & "<CTYPE>" & dsnCompType & "</CTYPE>"
            mstrPass = mstrPass & "<CSTR>" & dsnCompStr & "</CSTR>"
            mstrPass = mstrPass & "<CID>" & sCompCode & "</CID>"
            mstrPass = mstrPass & "<BID>" & "1" & "</BID>"
            mstrPass = mstrPass & "<UID>" & sUserId & "</UID>"
            mstrPass = mstrPass & "<MDES>" & "Sales Order" & "</MDES>"
            mstrPass = mstrPass & "<FPAR>" & "" & "</FPAR>"
            mstrPass = mstrPass & "<YID>" & sYearId & "</YID>"
            mstrPass = mstrPass & "<ACCESS>" & sAccess & "</ACCESS>"
            mstrPass = mstrPass & "<LINKBRAN>" & "1" & "</LINKBRAN>"
            ' Voucher type and number are joined with no separator to identify the source
            ' document.
            mstrPass = mstrPass & "<LINKDOC>" & vochtype.Text & vochno.Text & "</LINKDOC>"
            msg = "" : errctr = 0
            mRes = ExecDLL(FormName, mstrPass, "FORM")
            If errctr > 0 Then
                sLoginOk = False : MsgBox(msg)
                Exit Sub
            End If
        Else
        End If
    End Sub

    ''' <summary>
    ''' A selection is ignored when there is none or when it is the grid's last row. Otherwise the
    ''' second cell of the selected row supplies the voucher number.
    ''' </summary>
    Private Sub FindGrid_DoubleClick1(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindGrid.DoubleClick
        Dim sVocNo As String = ""
        Dim mRow As Integer
        If FindGrid.SelectedRows.Count <= 0 Then
            mRow = 0
        ElseIf FindGrid.SelectedRows(0).Index = FindGrid.Rows.Count - 1 Then
            mRow = 0
        Else
            mRow = 1
        End If
        If mRow = 0 Then Exit Sub
        sVocNo = FindGrid.SelectedRows(0).Cells(1).Value
        ' A blank voucher number leaves the form unchanged.
        If Len(Trim(sVocNo)) = 0 Then Exit Sub
        vochno.Text = sVocNo
        ' AddMode is reset to 0 before InitReco runs, so the form returns to view mode for the
        ' chosen voucher.
        AddMode = 0 : TabControl1.SelectedTab = TabPage1 : InitReco()
    End Sub

End Class
