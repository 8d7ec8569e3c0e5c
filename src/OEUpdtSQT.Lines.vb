Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reloads the line grid for the voucher named in vochtype and vochno. It clears the rows,
    ''' rebuilds the columns, then adds the non-cancelled ictran lines in tranno order.
    ''' </summary>
    Private Sub PopulateDataGridView()
        Dim dtab As DataTable

        DataGridView1.Rows.Clear()
        SetupGridView()


        ' The line description comes from ictran.remarks, not from icitems. Pack size and unit
        ' come from icitems through the left join.
        mQuery = "Select b.tranno,b.locacode,b.itemcode,b.remarks as itemdesc,c.packsize,"
        mQuery = mQuery & "b.qty,c.pkngunit,b.rate,b.amount,"
        mQuery = mQuery & "b.discpct,b.discamnt,b.staxpct,b.staxamnt,b.netamnt "

        mQuery = mQuery & "From ictran b "
        mQuery = mQuery & "left join icitems c on c.itemcode=b.itemcode "

        mQuery = mQuery & "where (b.iscancel is null or b.iscancel<=0) "
        mQuery = mQuery & "and b.brancode=" & sBranCode & " and b.vochtype='" & Replace(vochtype.Text, "'", "''") & "' and b.vochno='" & Replace(vochno.Text, "'", "''") & "' "
        mQuery = mQuery & "order by b.tranno "

        dtab = getdata(dsnCompType, dsnCompStr, mQuery)
        ' Lines whose itemcode is NULL are skipped. Other NULL values become 0, " " or "", so
        ' every cell gets a value.
        For i = 0 To dtab.Rows.Count - 1
            If Not IsDBNull(dtab.Rows(i)("itemcode")) Then
                Dim sItemdesc As String = ""
                sItemdesc = IIf(IsDBNull(dtab.Rows(i)("itemdesc")), " ", dtab.Rows(i)("itemdesc"))
                ' Array position is column position: 16 values for the 16 columns SetupGridView
                ' adds, with "" in the two button columns.
                Dim row() As String = {IIf(IsDBNull(dtab.Rows(i)("tranno")), 0, dtab.Rows(i)("tranno")), _
                                       IIf(IsDBNull(dtab.Rows(i)("locacode")), " ", dtab.Rows(i)("locacode")), _
                                       "", IIf(IsDBNull(dtab.Rows(i)("itemcode")), " ", dtab.Rows(i)("itemcode")), "", sItemdesc, _
                                       IIf(IsDBNull(dtab.Rows(i)("packsize")), 0, dtab.Rows(i)("packsize")), _
                                       IIf(IsDBNull(dtab.Rows(i)("qty")), 0, dtab.Rows(i)("qty")), _
                                       IIf(IsDBNull(dtab.Rows(i)("pkngunit")), "", dtab.Rows(i)("pkngunit")), _
                                       IIf(IsDBNull(dtab.Rows(i)("rate")), 0, dtab.Rows(i)("rate")), _
                                       IIf(IsDBNull(dtab.Rows(i)("amount")), 0, dtab.Rows(i)("amount")), _
                                       IIf(IsDBNull(dtab.Rows(i)("discpct")), 0, dtab.Rows(i)("discpct")), _
                                       IIf(IsDBNull(dtab.Rows(i)("discamnt")), 0, dtab.Rows(i)("discamnt")), _
                                       IIf(IsDBNull(dtab.Rows(i)("staxpct")), 0, dtab.Rows(i)("staxpct")), _
                                       IIf(IsDBNull(dtab.Rows(i)("staxamnt")), 0, dtab.Rows(i)("staxamnt")), _
                                       IIf(IsDBNull(dtab.Rows(i)("netamnt")), 0, dtab.Rows(i)("netamnt"))}

                DataGridView1.Rows.Add(row)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Cancelling the event suppresses the grid's default error dialog when a cell value cannot be
    ''' converted to its column's ValueType.
    ''' </summary>
    Private Sub DataGridView1_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Works only in add/edit mode. A click on a "&gt;" cell opens HelpShow, writes the returned
    ''' code into the row, and checks it against icloca or icitems.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If AddMode < 1 Then Exit Sub
        With DataGridView1
            If .Rows.Count < 1 Then Exit Sub
            Dim mLocaDtab As DataTable
            Dim mItemDtab As DataTable

            ' Column name lookups in the grid ignore case, so "LOCACODE" and "locacode" name the
            ' same column.
            If UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "H_LOCACODE" Then 'validating gridview for locacode
                DataGridView1.CurrentRow.Cells("LOCACODE").Value = HelpShow("locacode", Me.Name, "", "locacode", "")
                mQuery = "Select * from icloca "
                mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
                mQuery = mQuery & "and locacode='" & Replace(DataGridView1.CurrentRow.Cells("locacode").Value, "'", "''") & "' "
                mLocaDtab = getdata(dsnCompType, dsnCompStr, mQuery)
                ' mErrMessage is reset to " ". It is replaced only when a non-blank code is not
                ' found, so closing the help list with nothing chosen raises no warning.
                mErrMessage = " "
                If mLocaDtab.Rows.Count <= 0 Then
                    If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 Then
                        mErrMessage = "Invalid Code, please enter a valid one!"
                        .CurrentCell.Selected = True
                        Beep()
                    End If
                ElseIf IsDBNull(mLocaDtab.Rows(0)("locacode")) Then
                    ' The NULL-key branch warns only when the click is not on the last row.
                    If Len(Trim(DataGridView1.CurrentRow.Cells("locacode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                        mErrMessage = "Invalid Code, please enter a valid one!"
                        .CurrentCell.Selected = True
                        Beep()
                    End If
                End If
            Else
                If UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "H_ITEMCODE" Then 'validating gridview for itemcode
                    DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", "")
                    mQuery = "Select * from icitems "
                    mQuery = mQuery & "where (iscancel is null or iscancel<=0) "
                    mQuery = mQuery & "and itemcode='" & Replace(DataGridView1.CurrentRow.Cells("itemcode").Value, "'", "''") & "' "
                    mItemDtab = getdata(dsnCompType, dsnCompStr, mQuery)
                    mErrMessage = " "
                    If mItemDtab.Rows.Count <= 0 Then
                        If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    ElseIf IsDBNull(mItemDtab.Rows(0)("itemcode")) Then
                        If Len(Trim(DataGridView1.CurrentRow.Cells("itemcode").Value)) > 0 And e.RowIndex <> .Rows.Count - 1 Then
                            mErrMessage = "Invalid Code, please enter a valid one!"
                            .CurrentCell.Selected = True
                            Beep()
                        End If
                    Else
                        ' For a valid item, the description, pack size and unit are copied into
                        ' the row. Quantity, rate and the amounts are left as they were.
                        DataGridView1.CurrentRow.Cells("itemdesc").Value = IIf(IsDBNull(mItemDtab.Rows(0)("itemdesc")), "", mItemDtab.Rows(0)("itemdesc"))
                        DataGridView1.CurrentRow.Cells("packsize").Value = IIf(IsDBNull(mItemDtab.Rows(0)("packsize")), 0, mItemDtab.Rows(0)("packsize"))
                        DataGridView1.CurrentRow.Cells("pkngunit").Value = IIf(IsDBNull(mItemDtab.Rows(0)("pkngunit")), "", mItemDtab.Rows(0)("pkngunit"))
                    End If
                End If
            End If
        End With
        
    End Sub
    ''' <summary>
    ''' F2 on the code cell itself opens the same help lists as the "&gt;" buttons. Here the code is
    ''' not validated and no item details are filled in.
    ''' </summary>
    Private Sub DataGridView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridView1.KeyDown
        If AddMode < 1 Then Exit Sub
        Select Case e.KeyCode
            Case Keys.F2
                With DataGridView1
                    If .Rows.Count < 1 Then Exit Sub
                    If UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "LOCACODE" Then
                        DataGridView1.CurrentRow.Cells("locacode").Value = HelpShow("locacode", Me.Name, "", "locacode", "")
                    ElseIf UCase(.Columns(.CurrentCell.ColumnIndex).Name) = "ITEMCODE" Then
                        DataGridView1.CurrentRow.Cells("itemcode").Value = HelpShow("itemcode", Me.Name, "", "itemcode", "")
                    End If
                    .Focus()
                End With

        End Select
    End Sub

End Class
