Imports MySql.Data.MySqlClient
Imports System.Math
Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves the quotation in a fixed order: the glmast header first, then its ictran lines, then a
    ''' cleanup of ictran and gltran. Each statement goes through its own exec_sql call. A failed
    ''' statement shows its message and ends the save, and statements already run before it are not
    ''' undone here.
    ''' </summary>
    Private Sub cmdsav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSav.Click
        Dim desg As String, serlno As Double
    Dim ntranno As Double, vmrrnumb As String
    Dim irow As Integer
        ' Totals are refreshed before anything is written, so the total boxes match the grid that
        ' is about to be saved.
        RefrTotal()
    misErrors = 0
        ' The save is stopped here only when vochdate.Value is DBNull. Focus then goes back to the
        ' date so it can be corrected.
        If misErrors <= 0 And IsDBNull(vochdate.Value) = True Then
            MsgBox("Date not properly entered!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors += 1
        End If
    If misErrors > 0 Then
        vochdate.Focus() : Exit Sub
    End If

    txtMessage.Text = ""
        mErrMessage = ""
    misErrors = 0 : desg = "" : serlno = 0

    vmrrnumb = ""
    ' A blank number or the "**NEW**" marker set by cmdCopy gets a fresh number. The yyMM of the
    ' voucher date is the prefix, and the serial from GLGetNextDocNo is padded to four digits. For
    ' example, prefix 2403 and serial 7 give 24030007.
    If Len(Trim(vochno.Text)) <= 0 Or vochno.Text = "**NEW**" Then
        desg = Format(vochdate.Value, "yyMM") : serlno = GLGetNextDocNo(vochtype.Text, "glmast", desg)
        vmrrnumb = Trim(desg) & Format(serlno, "0000")
        vochno.Text = Trim(vmrrnumb)
    End If

    ' An existing header is reused as it is. Only a missing one is inserted, with vochpref and
    ' vochsuff taken from desg and serlno. A number typed by hand therefore stores an empty prefix
    ' and a suffix of 0.
    mQuery = "brancode=" & sBranCode & " and vochtype=@p0 "
    mQuery += "and vochno=@p1 "
    If check_tranexist(dsnCompType, dsnCompStr, "glmast", mQuery, Trim(vochtype.Text), Trim(vochno.Text)) = True Then
    Else
        mQuery = "Insert Into glmast(brancode,vochtype,vochno,vochpref,vochsuff,"
        mQuery += "iscancel,cancuser,cancdate,entruser,entrdate) "
        mQuery += "Values(" & sBranCode & ",@p0,"
        mQuery += "@p1,'" & desg & "'," & serlno & ","
        mQuery += "0,'',null,'" & sUserId & "','" & Format(Now, sDtFmtSaveTm) & "'"
        mQuery += ")"

        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, Trim(vochno.Text))
        If Len(Trim(mErrMessage)) <= 0 Then
            CurRec = 1
        Else
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    ' Whether the header was inserted or reused, its fields are overwritten from the form. Party
    ' name goes to both prtyname and custname through @p3, and refdate takes the voucher date
    ' rather than a separate value.
    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "Update glmast Set "
        mQuery += "vochdate='" & Format(vochdate.Value, sDtFmtSave) & "',"
        mQuery += "corrcode=@p2,"
        mQuery += "prtyname=@p3,"
        mQuery += "custname=@p3,"
        mQuery += "address=@p4,"
        mQuery += "contpers=@p5,"
        mQuery += "telno=@p6,"
        mQuery += "emailid=@p7,"
        mQuery += "itemctrlcode='" & sItemCtrlCode & "',"
        mQuery += "spterms=@p8,"
        mQuery += "remarks=@p9,"
        mQuery += "refno=@p10,"
        mQuery += "refdate='" & Format(vochdate.Value, sDtFmtSave) & "',"
        mQuery += "projcode=" & Val(projdesc.SelectedValue) & ","
        mQuery += "iscancel=0,cancuser='',cancdate=null,"
        mQuery += "updtuser='" & sUserId & "',"
        mQuery += "updtdate='" & Format(Now, sDtFmtSaveTm) & "' "
        mQuery += "where brancode=" & sBranCode & " and vochtype=@p0 "
        mQuery += "and vochno=@p1 "

        ' The arguments after the query fill @p0 to @p10 by position. Single quotes are stripped
        ' from remarks and refno before they are stored.
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text, corrcode.Text, custname.Text, address.Text, Trim(contpers.Text), _
            telno.Text, emailid.Text, Trim(spterms.Text), Replace(remarks.Text, "'", ""), Replace(refno.Text, "'", ""))
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage) : Exit Sub
        End If
    End If

    ' Every existing line of this voucher is marked cancelled before the grid is written. Each
    ' grid line revives its row by setting iscancel back to 0, and the delete further down removes
    ' whatever is still marked. This order means lines removed from the grid disappear from
    ' ictran.
    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "update ictran set iscancel=1 Where brancode=" & sBranCode & " and vochtype=@p0 "
        mQuery += "and vochno=@p1 "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    ntranno = 0
    If Len(Trim(mErrMessage)) <= 0 Then
        ' Line numbers are counted only over rows with a nonzero qty or amount, so blank rows use
        ' no number. For example, rows with qty 5, 0 (amount 0) and 3 are saved as tranno 1 and 2.
        mtranno = 0
        For irow = 0 To DataGridView1.Rows.Count - 1
            If Val(DataGridView1.Rows(irow).Cells("qty").Value) <> 0 Or _
            Val(DataGridView1.Rows(irow).Cells("amount").Value) <> 0 Then
                mtranno += 1

                mQuery = "brancode=" & sBranCode & " and vochtype=@p0 "
                mQuery += "and vochno=@p1 "
                mQuery += "and tranno=" & mtranno & " "
                ' A row is inserted with only its key columns when that tranno does not exist yet.
                ' The update below then fills it in, so new rows and reused rows take the same
                ' path.
                If check_tranexist(dsnCompType, dsnCompStr, "ictran", mQuery, Trim(vochtype.Text), Trim(vochno.Text)) = False Then
                    mQuery = "Insert Into ictran(brancode,vochtype,vochno,tranno,iscancel) "
                    mQuery += "Values(" & sBranCode & ",@p0,@p1,"
                    mQuery += mtranno & ","
                    mQuery += "0)"
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text)
                    If Len(Trim(mErrMessage)) > 0 Then
                        MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
                    End If
                End If

                mQuery = "update ictran set "
                mQuery += "vochdate='" & Format(vochdate.Value, sDtFmtSave) & "',"
                ' Only a DBNull cell gets the literal default, here location 01. A cell holding
                ' Nothing takes the parameter branch, and Convert.ToString turns it into an empty
                ' string.
                If IsDBNull(DataGridView1.Rows(irow).Cells("locacode").Value) Then
                    mQuery += "locacode='01',"
                Else
                    mQuery += "locacode=@p2,"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("itemcode").Value) Then
                    mQuery += "itemcode='',"
                Else
                    mQuery += "itemcode=@p3,"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("itemdesc").Value) Then
                    mQuery += "itemdesc='',"
                Else
                    mQuery += "itemdesc=@p4,"
                End If
                ' remarks is filled from the itemdesc cell through the same @p4 parameter.
                If IsDBNull(DataGridView1.Rows(irow).Cells("itemdesc").Value) Then
                    mQuery += "remarks='',"
                Else
                    mQuery += "remarks=@p4,"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("qty").Value) Then
                    mQuery += "qty=0,"
                Else
                    mQuery += "qty=" & Val(DataGridView1.Rows(irow).Cells("qty").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("pkngunit").Value) Then
                    mQuery += "pkngunit='',"
                Else
                    mQuery += "pkngunit=@p5,"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("rate").Value) Then
                    mQuery += "rate=0,"
                Else
                    mQuery += "rate=" & Val(DataGridView1.Rows(irow).Cells("rate").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("amount").Value) Then
                    mQuery += "amount=0,"
                Else
                    mQuery += "amount=" & Val(DataGridView1.Rows(irow).Cells("amount").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("discpct").Value) Then
                    mQuery += "discpct=0,"
                Else
                    mQuery += "discpct=" & Val(DataGridView1.Rows(irow).Cells("discpct").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("discamnt").Value) Then
                    mQuery += "discamnt=0,"
                Else
                    mQuery += "discamnt=" & Val(DataGridView1.Rows(irow).Cells("discamnt").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("staxpct").Value) Then
                    mQuery += "staxpct=0,"
                Else
                    mQuery += "staxpct=" & Val(DataGridView1.Rows(irow).Cells("staxpct").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("staxamnt").Value) Then
                    mQuery += "staxamnt=0,"
                Else
                    mQuery += "staxamnt=" & Val(DataGridView1.Rows(irow).Cells("staxamnt").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("netamnt").Value) Then
                    mQuery += "netamnt=0,"
                Else
                    mQuery += "netamnt=" & Val(DataGridView1.Rows(irow).Cells("netamnt").Value) & ","
                End If
                mQuery += "commpct=0,"
                mQuery += "commamnt=0,"
                ' Every line is stored with the same fixed posting values: vochtypeno 22, credit
                ' side C, sign -1, and zero debit quantity and debit amount. The credit quantity
                ' and credit amount repeat qty and netamnt.
                mQuery += "vochtypeno=" & 22 & ","
                mQuery += "drcrtype='C',"
                mQuery += "drcrsign=" & -1 & ","
                mQuery += "drqty=" & 0 & ","
                If IsDBNull(DataGridView1.Rows(irow).Cells("qty").Value) Then
                    mQuery += "crqty=0,"
                Else
                    mQuery += "crqty=" & Val(DataGridView1.Rows(irow).Cells("qty").Value) & ","
                End If
                mQuery += "dramount=" & 0 & ","
                If IsDBNull(DataGridView1.Rows(irow).Cells("netamnt").Value) Then
                    mQuery += "cramount=0,"
                Else
                    mQuery += "cramount=" & Val(DataGridView1.Rows(irow).Cells("netamnt").Value) & ","
                End If
                mQuery += "stcktran=" & 0 & ","
                mQuery += "calccost=1,"
                If IsDBNull(DataGridView1.Rows(irow).Cells("qty").Value) Then
                    mQuery += "costqty=0,"
                Else
                    ' Cost fields carry the opposite sign of the sale. For example, qty 4 with
                    ' netamnt 222.3 gives costqty -4 and costamnt -222.3. costrate is 222.3
                    ' divided by 4 through calcDiv, rounded to 4 decimals, which gives 55.575.
                    mQuery += "costqty=" & Val(DataGridView1.Rows(irow).Cells("qty").Value) * -1 & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("qty").Value) Or _
                IsDBNull(DataGridView1.Rows(irow).Cells("netamnt").Value) Then
                    mQuery += "costrate=0,"
                Else
                    mQuery += "costrate=" & Math.Round(calcDiv(Val(DataGridView1.Rows(irow).Cells("netamnt").Value), Val(DataGridView1.Rows(irow).Cells("qty").Value)), 4) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("netamnt").Value) Then
                    mQuery += "costamnt=0,"
                Else
                    mQuery += "costamnt=" & Val(DataGridView1.Rows(irow).Cells("netamnt").Value) * -1 & ","
                End If

                mQuery += "iscancel=0 "
                mQuery += "where brancode=" & sBranCode & " and vochtype=@p0 "
                mQuery += "and vochno=@p1 "
                mQuery += "and tranno=" & mtranno & " "

                ' The four extra arguments fill @p2 to @p5 by position: location, item,
                ' description, packing unit. They are passed even when the query used a literal
                ' default instead of the parameter.
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, Trim(vochtype.Text), Trim(vochno.Text), _
                    Convert.ToString(DataGridView1.Rows(irow).Cells("locacode").Value), Convert.ToString(DataGridView1.Rows(irow).Cells("itemcode").Value), _
                    Convert.ToString(DataGridView1.Rows(irow).Cells("itemdesc").Value), Convert.ToString(DataGridView1.Rows(irow).Cells("pkngunit").Value))
                If Len(Trim(mErrMessage)) > 0 Then
                    MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
                End If
            End If
        Next
    End If

    If Len(Trim(mErrMessage)) <= 0 Then
        ' Rows still marked by the earlier cancel step are the ones with no matching grid line,
        ' and they are removed here.
        mQuery = "Delete From ICTRAN Where iscancel=1 and brancode=" & sBranCode & " and vochtype=@p0 "
        mQuery += "and vochno=@p1 "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If


    If Len(Trim(mErrMessage)) <= 0 Then
        ' netamnt is recomputed in the database as amount minus discamnt plus staxamnt, which
        ' replaces any net typed into the grid. For example, 200 minus 10 plus 32.3 gives 222.3.
        ' cramount, costamnt and costrate keep the grid's netamnt.
        mQuery = "update ictran set netamnt=(isnull(amount,0)-isnull(discamnt,0))+isnull(staxamnt,0) "
        mQuery += "Where brancode=" & sBranCode & " and vochtype=@p0 "
        mQuery += "and vochno=@p1 "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    ' All gltran rows of this voucher are marked and then deleted, so after a save none remain for
    ' it. This handler writes none back.
    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "update gltran set iscancel=1 Where brancode=" & sBranCode & " and vochtype=@p0 "
        mQuery += "and vochno=@p1 "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If
    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "Delete From gltran Where iscancel=1 and brancode=" & sBranCode & " and vochtype=@p0 "
        mQuery += "and vochno=@p1 "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery, vochtype.Text, vochno.Text)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    ' Every failing step has already exited, so normally the else branch runs. It keeps the
    ' voucher date for cmdCopy, leaves add mode and reloads the form.
    If Len(Trim(mErrMessage)) > 0 Then
        misErrors += 1 : txtMessage.Text = mErrMessage
        MsgBox("Saving Failed ...... " & Trim(mErrMessage))
    Else
        mCurrDate = vochdate.Value
        AddMode = 0 : CurRec = 1
        RefrForm()
        ActiForm()
    End If

End Sub

''' <summary>
''' Drops unsaved edits. CurRec and AddMode are set to 0 before InitReco reloads the voucher.
''' </summary>
Private Sub cmdrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRev.Click

    CurRec = 0 : AddMode = 0
    InitReco()
End Sub

''' <summary>
''' Keeps the header and grid as they are, but sets the number to the "**NEW**" marker. The next
''' save then allocates a new number instead of overwriting the source. The date from the last save
''' is reused and sordno is cleared.
''' </summary>
Private Sub cmdCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
    vochno.Text = "**NEW**"
    vochdate.Value = mCurrDate
    sordno.Text = ""
    CurRec = 0 : AddMode = 1 : ActiForm()
End Sub

#Region " Windows Form Designer generated code "

#End Region

End Class
