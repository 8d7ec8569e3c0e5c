Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Steps back to the nearest earlier voucher of the same type in this branch and loads it
    ''' through InitReco.
    ''' </summary>
    Private Sub cmdPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrev.Click
        TabControl1.SelectedTab = TabPage1
        Dim myDT As DataTable
        Dim mVochno As String = ""

        ' vochno is compared as text, so "SQT0010" sorts before "SQT009". An aggregate without
        ' GROUP BY always returns one row, which holds NULL when there is no earlier voucher.
        mQuery = "select max(vochno) as vochno From glmast Where brancode=" & sBranCode & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno<'" & Replace(vochno.Text, "'", "''") & "' "
        ' When sItemCtrlCode is set, only vouchers with that itemctrlcode are stepped through,
        ' matching the filter in Find_Now.
        If Len(Trim(sItemCtrlCode)) <> 0 Then
            mQuery = mQuery & "and itemctrlcode='" & sItemCtrlCode & "' "
        End If
        myDT = getdata(dsnCompType, dsnCompStr, mQuery)
        If myDT.Rows.Count <= 0 Then
        Else
            ' A NULL from max() becomes "", which the check below treats as "no earlier voucher".
            mVochno = IIf(IsDBNull(myDT.Rows(0)("vochno")), "", myDT.Rows(0)("vochno"))
        End If

        ' At the first voucher the number comes back empty, so vochno and the loaded record stay
        ' as they were.
        If Len(Trim(mVochno)) <> 0 Then
            vochno.Text = mVochno
            AddMode = Nothing
            InitReco()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors cmdPrev_Click but takes min(vochno) greater than the current number. With "SQT005"
    ''' shown and "SQT006" and "SQT009" stored, it loads "SQT006". At the last voucher it does
    ''' nothing.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        TabControl1.SelectedTab = TabPage1
        Dim myDT As DataTable
        Dim mVochno As String = ""

        mQuery = "select min(vochno) as vochno From glmast Where brancode=" & sBranCode & " and vochtype='" & Replace(vochtype.Text, "'", "''") & "' and vochno>'" & Replace(vochno.Text, "'", "''") & "' "
        If Len(Trim(sItemCtrlCode)) <> 0 Then
            mQuery = mQuery & "and itemctrlcode='" & sItemCtrlCode & "' "
        End If
        myDT = getdata(dsnCompType, dsnCompStr, mQuery)
        If myDT.Rows.Count <= 0 Then
        Else
            mVochno = IIf(IsDBNull(myDT.Rows(0)("vochno")), "", myDT.Rows(0)("vochno"))
        End If

        If Len(Trim(mVochno)) <> 0 Then
            vochno.Text = mVochno
            AddMode = Nothing
            InitReco()
        End If
    End Sub

    Private Sub cmdext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExt.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Recomputes totals through RefrTotal only while AddMode is 1 or more, so changes made while a
    ''' record is only displayed leave the totals alone.
    ''' </summary>
    Private Sub cartamnt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If AddMode >= 1 Then
            RefrTotal()
        End If
    End Sub

    Private Sub adjamnt_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If AddMode >= 1 Then
            RefrTotal()
        End If
    End Sub

    ''' <summary>
    ''' The customer list opens only in add/edit mode. The value HelpShow returns replaces
    ''' corrcode.Text as it is.
    ''' </summary>
    Private Sub h_corrcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles h_corrcode.Click
        If AddMode >= 1 Then
            corrcode.Text = HelpShow("CUSTCODE", Me.Name, corrcode.Text, "acctcode", "")
            corrcode.Focus()
        End If
    End Sub

    ''' <summary>
    ''' F2 in corrcode opens the same customer list as the h_corrcode button.
    ''' </summary>
    Private Sub corrcode_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles corrcode.KeyDown
        If AddMode >= 1 Then
            Select Case e.KeyCode
                Case Keys.F2
                    corrcode.Text = HelpShow("CUSTCODE", Me.Name, corrcode.Text, "acctcode", "")
                    corrcode.Focus()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Runs on every focus loss, even when not editing. corrdesc is cleared first, so an empty or
    ''' unknown code leaves the description blank.
    ''' </summary>
    Private Sub corrcode_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles corrcode.LostFocus
        corrdesc.Text = ""
        Dim myDT As DataTable

        If Len(Trim(corrcode.Text)) <> 0 Then
            ' Looks the code up in oecustomers and copies the name, address, phone and email into
            ' the form. A NULL column becomes "".
            mQuery = "Select * from oecustomers where acctcode='" & Replace(corrcode.Text, "'", "''") & "' "
            myDT = getdata(dsnCompType, dsnCompStr, mQuery)
            If myDT.Rows.Count >= 1 Then
                If IsDBNull(myDT.Rows(0)("acctdesc")) Then
                Else
                    corrdesc.Text = Trim(myDT.Rows(0)("acctdesc"))
                End If
                ' custname is always overwritten from the account description, so any name typed
                ' earlier is replaced when a valid code is left.
                custname.Text = Trim(corrdesc.Text)

                If IsDBNull(myDT.Rows(0)("address")) Then
                    address.Text = ""
                Else
                    address.Text = Trim(myDT.Rows(0)("address"))
                End If

                If IsDBNull(myDT.Rows(0)("telno")) Then
                    telno.Text = ""
                Else
                    telno.Text = Trim(myDT.Rows(0)("telno"))
                End If

                If IsDBNull(myDT.Rows(0)("emailid")) Then
                    emailid.Text = ""
                Else
                    emailid.Text = Trim(myDT.Rows(0)("emailid"))
                End If

            Else
                ' The invalid-code warning is shown only in add/edit mode. When a record is only
                ' displayed, an unknown code just leaves the fields as they were, with corrdesc
                ' blank.
                If Len(Trim(corrcode.Text)) <> 0 And AddMode >= 1 Then
                    MsgBox("Invalid Code, Please re-enter correct one!")
                    corrcode.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills FindGrid with one row per voucher line for the current voucher type and branch,
    ''' narrowed by whichever filter boxes hold text. The grid style is set again on every call.
    ''' </summary>
    Private Sub Find_Now()
        With FindGrid.ColumnHeadersDefaultCellStyle
            .BackColor = Color.Navy
            .ForeColor = Color.White
            .Font = New Drawing.Font(FindGrid.Font, FontStyle.Bold)
            .Alignment = DataGridViewContentAlignment.MiddleCenter
        End With
        With FindGrid
            .ReadOnly = True
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
            .CellBorderStyle = DataGridViewCellBorderStyle.Single
            .GridColor = Color.Black
            .RowHeadersVisible = False 'first column beside the DataGridViewColumn
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
        End With
        ' Columns are aliased for the grid headers. VoucherNo is the second column, which
        ' FindGrid_DoubleClick reads as Cells(1).
        mFindQuery = "select a.vochdate as Date,a.vochno as VoucherNo,a.corrcode as Id,c.acctdesc as Description,"
        mFindQuery = mFindQuery & "b.locacode,b.itemcode as ItemId,d.itemdesc as Item_Description,"
        mFindQuery = mFindQuery & "b.qty as Quantity,b.rate as Rate,b.amount as Amount,"
        mFindQuery = mFindQuery & "b.discpct,b.discamnt,b.staxpct,b.staxamnt,b.netamnt "
        mFindQuery = mFindQuery & "from glmast a "
        ' Left joins keep vouchers without ictran lines; such a voucher shows once with empty item
        ' columns. A voucher with three lines shows three times.
        mFindQuery = mFindQuery & "left join ictran b on b.brancode=a.brancode and b.vochtype=a.vochtype and b.vochno=a.vochno "
        mFindQuery = mFindQuery & "left join oecustomers c on c.acctcode=a.corrcode "
        mFindQuery = mFindQuery & "left join icitems d on d.itemcode=b.itemcode "
        ' The cancel check applies only to glmast, which cmdDel_Click also sets, so cancelled
        ' vouchers drop out of the list.
        mFindQuery = mFindQuery & "where (a.iscancel is null or a.iscancel<=0) "

        mFindQuery = mFindQuery & "and a.brancode=" & sBranCode & " and a.vochtype='" & Replace(vochtype.Text, "'", "''") & "' "

        ' Each filter is a substring match: "ab" in FindAcct matches "Cabot". Empty or blank boxes
        ' add no condition.
        If Len(Trim(FindAcct.Text)) > 0 Then
            mFindQuery = mFindQuery & "and c.acctdesc like '%" & Replace(Trim(FindAcct.Text), "'", "''") & "%' "
        End If
        ' Filtering on columns of b or d removes vouchers that have no lines, because their NULL
        ' values fail the LIKE test.
        If Len(Trim(FindItem.Text)) > 0 Then
            mFindQuery = mFindQuery & "and d.itemdesc like '%" & Replace(Trim(FindItem.Text), "'", "''") & "%' "
        End If
        If Len(Trim(finditemcode.Text)) > 0 Then
            mFindQuery = mFindQuery & "and b.itemcode like '%" & Replace(Trim(finditemcode.Text), "'", "''") & "%' "
        End If
        If Len(Trim(Findacctcode.Text)) > 0 Then
            mFindQuery = mFindQuery & "and a.corrcode like '%" & Replace(Trim(Findacctcode.Text), "'", "''") & "%' "
        End If
        If Len(Trim(findvochno.Text)) > 0 Then
            mFindQuery = mFindQuery & "and a.vochno like '%" & Replace(Trim(findvochno.Text), "'", "''") & "%' "
        End If
        ' Keeps the list to the same itemctrlcode that Previous and Next step through.
        If Len(Trim(sItemCtrlCode)) > 0 Then
            mFindQuery = mFindQuery & "and a.itemctrlcode='" & sItemCtrlCode & "' "
        End If
        mFindQuery = mFindQuery & "order by a.vochdate,a.vochno "

        ' The result is kept in dtFindHelpData, and the grid binds to its DefaultView.
        dtFindHelpData = getdata(dsnCompType, dsnCompStr, mFindQuery)
        FindGrid.DataSource = dtFindHelpData.DefaultView
    End Sub

    ''' <summary>
    ''' Entering the find tab refreshes the list, so vouchers saved or cancelled since the last
    ''' search appear or drop out.
    ''' </summary>
    Private Sub TabPage2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage2.Enter
        Find_Now()
    End Sub

    Private Sub FindNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindNow.Click
        Find_Now()
    End Sub

    ''' <summary>
    ''' No Handles clause is shown here. When the handler runs, it loads the voucher on the selected
    ''' row and returns to TabPage1.
    ''' </summary>
    Private Sub FindGrid_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The last grid row is skipped, since it is the grid's empty new-row line when row adding
        ' is allowed.
        If FindGrid.SelectedRows.Count > 0 AndAlso _
  FindGrid.SelectedRows(0).Index <> (FindGrid.Rows.Count - 1) Then
            Dim mReco As String = ""
            With FindGrid
                mReco = .SelectedRows(0).Cells(1).Value
            End With
            ' A blank VoucherNo, such as one from an empty row, leaves the current record alone.
            If Len(Trim(mReco)) <> 0 Then
                vochno.Text = mReco
                AddMode = Nothing
                TabControl1.SelectedTab = TabPage1
                InitReco()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each keystroke in a filter box runs the whole query again, so the list narrows while typing.
    ''' </summary>
    Private Sub FindAcct_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindAcct.TextChanged
        Find_Now()
    End Sub

    Private Sub FindItem_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindItem.TextChanged
        Find_Now()
    End Sub

    Private Sub FindAcctcode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Findacctcode.TextChanged
        Find_Now()
    End Sub

    Private Sub Finditemcode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles finditemcode.TextChanged
        Find_Now()
    End Sub

    Private Sub Findvochno_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles findvochno.TextChanged
        Find_Now()
    End Sub

    Private Sub OEUpdtSQT_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Appends a line numbered one past the current row count. With three rows the new line gets
    ''' tranno 4.0. Its hidden locacode defaults to "01".
    ''' </summary>
    Private Sub BAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BAdd.Click
        On Error Resume Next
        With DataGridView1
            ' The single value fills the first column only, tranno; every other cell starts empty.
            .Rows.Add(New Object() {1.0 + DataGridView1.Rows.Count})
            .Rows(.Rows.Count - 1).Cells("locacode").Value = "01"
        End With
        On Error GoTo 0
        DataGridView1.Focus()
    End Sub

    ''' <summary>
    ''' CurrentRow is Nothing when the grid is empty. On Error Resume Next lets that case pass, and
    ''' RefrTotal still runs afterwards.
    ''' </summary>
    Private Sub BDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BDel.Click
        On Error Resume Next
        If Not (DataGridView1.CurrentRow.IsNewRow) Then
            DataGridView1.Rows.Remove(DataGridView1.CurrentRow)
        End If
        On Error GoTo 0
        RefrTotal()
    End Sub

    ''' <summary>
    ''' Builds the 16 line columns. Their order must match the 16-value arrays that
    ''' PopulateDataGridView adds, because rows are filled by position.
    ''' </summary>
    Private Sub SetupGridView()
        Dim col0 As New DataGridViewTextBoxColumn
        Dim col1 As DataGridViewTextBoxColumn
        ' The numeric columns accept only digits and control keys while editing. Those with
        ' AllowDecimal also accept one decimal point.
        Dim col2 As New DataGridViewNumericTextBoxColumn
        Dim col3 As New DataGridViewNumericTextBoxColumn
        Dim col4 As New DataGridViewNumericTextBoxColumn
        Dim col5 As New DataGridViewNumericTextBoxColumn
        Dim col6 As New DataGridViewNumericTextBoxColumn

        ' tranno is read-only and set by BAdd_Click or loaded from ictran. Its Double type matches
        ' the 1.0 + count that BAdd_Click adds.
        With col0
            .HeaderText = "#."
            .Name = "tranno"
            .DataPropertyName = "tranno"
            .Width = 35
            .ValueType = GetType(System.Double)
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        End With

        col1 = New DataGridViewTextBoxColumn
        With col1
            .HeaderText = "Material Center"
            .Name = "locacode"
            .DataPropertyName = "locacode"
            .ValueType = GetType(System.String)
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            ' The location column and its button are hidden, so the location keeps the "01" from
            ' BAdd_Click or the value loaded from ictran.
            .Visible = False
        End With

        ' Button columns show ">" in every cell. DataGridView1_CellClick treats a click on
        ' h_locacode or h_itemcode as a help request.
        Dim htxtCol1 As New DataGridViewButtonColumn()
        With htxtCol1
            .HeaderText = ">"
            .Text = ">"
            .Name = "h_locacode"
            .DataPropertyName = "h_locacode"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.String)
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Visible = False
        End With

        Dim col2a As New DataGridViewTextBoxColumn
        With col2a
            .HeaderText = "ItemCode"
            .Name = "itemcode"
            .DataPropertyName = "itemcode"
            .ValueType = GetType(System.String)
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim htxtCol2a As New DataGridViewButtonColumn()
        With htxtCol2a
            .HeaderText = ">"
            .Text = ">"
            .Name = "h_itemcode"
            .DataPropertyName = "h_itemcode"
            .Width = 20
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.String)
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim col2b As New DataGridViewTextBoxColumn
        With col2b
            .HeaderText = "Description"
            .Name = "itemdesc"
            .DataPropertyName = "itemdesc"
            .ValueType = GetType(System.String)
            .Width = 125
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        ' Pack size and unit are read-only here and are filled from icitems when an item is picked
        ' with the ">" button.
        Dim col2c As New DataGridViewNumericTextBoxColumn
        With col2c
            .HeaderText = "Pack Size"
            .Name = "packsize"
            .DataPropertyName = "packsize"
            .AllowDecimal = True
            .Width = 50
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            ' The "#,##0" format shows whole units with group separators, so 1500 displays as
            ' "1,500".
            .DefaultCellStyle.Format = "#,##0"
        End With

        Dim col2d As New DataGridViewNumericTextBoxColumn
        With col2d
            .HeaderText = "Quantity"
            .Name = "qty"
            .DataPropertyName = "qty"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            ' Quantity and rate show four decimals: 1234.5 displays as "1,234.5000". Money columns
            ' use "#,##0.00", so the same value shows as "1,234.50".
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        Dim col2e As New DataGridViewTextBoxColumn
        With col2e
            .HeaderText = "Unit"
            .Name = "pkngunit"
            .DataPropertyName = "pkngunit"
            .ValueType = GetType(System.String)
            .Width = 40
            .ReadOnly = True
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .SortMode = DataGridViewColumnSortMode.NotSortable
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
        End With

        Dim col2f As New DataGridViewNumericTextBoxColumn
        With col2f
            .HeaderText = "@Rate"
            .Name = "rate"
            .DataPropertyName = "rate"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        Dim col2g As New DataGridViewNumericTextBoxColumn
        With col2g
            .HeaderText = "Amount"
            .Name = "amount"
            .DataPropertyName = "amount"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        ' col2 to col6 hold the discount, tax and net columns, which are added after amount.
        With col2

            .HeaderText = "Disc%"
            .Name = "discpct"
            .DataPropertyName = "discpct"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        With col3
            .HeaderText = "Discount"
            .Name = "discamnt"
            .DataPropertyName = "discamnt"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        With col4
            .HeaderText = "Stax%"
            .Name = "staxpct"
            .DataPropertyName = "staxpct"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.0000"
        End With

        With col5
            .HeaderText = "SalesTax"
            .Name = "staxamnt"
            .DataPropertyName = "staxamnt"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        With col6
            .HeaderText = "NetAmount"
            .Name = "netamnt"
            .DataPropertyName = "netamnt"
            .AllowDecimal = True
            .Width = 75
            .ReadOnly = False
            .Frozen = False
            .Resizable = DataGridViewTriState.True
            .ValueType = GetType(System.Decimal)
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            .MaxInputLength = 15
            .DefaultCellStyle.Format = "#,##0.00"
        End With

        With DataGridView1
            ' Users cannot add or delete rows directly. Lines come only from BAdd_Click,
            ' BDel_Click and PopulateDataGridView.
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeColumns = True
            ' Columns are cleared first, because PopulateDataGridView calls this method on every
            ' load and would otherwise add the set again.
            .Columns.Clear()
            .Columns.Add(col0)
            .Columns.Add(col1)
            .Columns.Add(htxtCol1)
            .Columns.Add(col2a)
            .Columns.Add(htxtCol2a)
            .Columns.Add(col2b)
            .Columns.Add(col2c)
            .Columns.Add(col2d)
            .Columns.Add(col2e)
            .Columns.Add(col2f)
            .Columns.Add(col2g)
            .Columns.Add(col2)
            .Columns.Add(col3)
            .Columns.Add(col4)
            .Columns.Add(col5)
            .Columns.Add(col6)

            .Refresh()
        End With
    End Sub

End Class
