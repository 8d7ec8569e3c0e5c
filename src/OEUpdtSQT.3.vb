Imports MySql.Data.MySqlClient
Imports System.Math
Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

    Private Sub cmdsav_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSav.Click
        Dim desg As String, serlno As Double
    Dim ntranno As Double, vmrrnumb As String
    Dim irow As Integer
        RefrTotal()
    misErrors = VariantType.Empty
        If misErrors <= 0 And IsDBNull(vochdate.Value) = True Then
            MsgBox("Date not properly entered!", MsgBoxStyle.OkOnly, "WARNING")
            misErrors += 1
        End If
    If misErrors > 0 Then
        vochdate.Focus() : Exit Sub
    End If

    txtMessage.Text = ""
        mErrMessage = ""
    misErrors = VariantType.Empty : desg = "" : serlno = 0

    vmrrnumb = ""
    If Len(Trim(vochno.Text)) <= 0 Or vochno.Text = "**NEW**" Then
        desg = Format(vochdate.Value, "yyMM") : serlno = GLGetNextDocNo(vochtype.Text, "glmast", desg)
        vmrrnumb = Trim(desg) & Format(serlno, "0000")
        vochno.Text = Trim(vmrrnumb)
    End If

    mQuery = "brancode=" & sBranCode & " and vochtype='" & Trim(vochtype.Text) & "' "
    mQuery += "and vochno='" & Trim(vochno.Text) & "' "
    If check_tranexist(dsnCompType, dsnCompStr, "glmast", mQuery) = True Then
    Else
        mQuery = "Insert Into glmast(brancode,vochtype,vochno,vochpref,vochsuff,"
        mQuery += "iscancel,cancuser,cancdate,entruser,entrdate) "
        mQuery += "Values(" & sBranCode & ",'" & vochtype.Text & "',"
        mQuery += "'" & Trim(vochno.Text) & "','" & desg & "'," & serlno & ","
        mQuery += "0,'',null,'" & sUserId & "','" & Format(Now, sDtFmtSaveTm) & "'"
        mQuery += ")"

        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) <= 0 Then
            CurRec = VariantType.Null
        Else
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "Update glmast Set "
        mQuery += "vochdate='" & Format(vochdate.Value, sDtFmtSave).ToString & "',"
        mQuery += "corrcode='" & corrcode.Text & "',"
        mQuery += "prtyname='" & custname.Text & "',"
        mQuery += "custname='" & custname.Text & "',"
        mQuery += "address='" & address.Text & "',"
        mQuery += "contpers='" & Trim(contpers.Text) & "',"
        mQuery += "telno='" & telno.Text & "',"
        mQuery += "emailid='" & emailid.Text & "',"
        mQuery += "itemctrlcode='" & sItemCtrlCode & "',"
        mQuery += "spterms='" & Trim(spterms.Text) & "',"
        mQuery += "remarks='" & Replace(remarks.Text, "'", "") & "',"
        mQuery += "refno='" & Replace(refno.Text, "'", "") & "',"
        mQuery += "refdate='" & Format(vochdate.Value, sDtFmtSave).ToString & "',"
        mQuery += "projcode=" & Val(projdesc.SelectedValue) & ","
        mQuery += "iscancel=0,cancuser='',cancdate=null,"
        mQuery += "updtuser='" & sUserId & "',"
        mQuery += "updtdate='" & Format(Now, sDtFmtSaveTm) & "' "
        mQuery += "where brancode=" & sBranCode & " and vochtype='" & vochtype.Text & "' "
        mQuery += "and vochno='" & vochno.Text & "' "

        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage) : Exit Sub
        End If
    End If

    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "update ictran set iscancel=1 Where brancode=" & sBranCode & " and vochtype='" & vochtype.Text & "' "
        mQuery += "and vochno='" & vochno.Text & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    ntranno = 0
    If Len(Trim(mErrMessage)) <= 0 Then
        mtranno = 0
        For irow = 0 To DataGridView1.Rows.Count - 1
            If Val(DataGridView1.Rows(irow).Cells("qty").Value) <> 0 Or _
            Val(DataGridView1.Rows(irow).Cells("amount").Value) <> 0 Then
                mtranno += 1

                mQuery = "brancode=" & sBranCode & " and vochtype='" & Trim(vochtype.Text) & "' "
                mQuery += "and vochno='" & Trim(vochno.Text) & "' "
                mQuery += "and tranno=" & mtranno & " "
                If check_tranexist(dsnCompType, dsnCompStr, "ictran", mQuery) = False Then
                    mQuery = "Insert Into ictran(brancode,vochtype,vochno,tranno,iscancel) "
                    mQuery += "Values(" & sBranCode & ",'" & vochtype.Text & "','" & vochno.Text & "',"
                    mQuery += ""
                    mQuery += mtranno & ","
                    mQuery += "0)"
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                    If Len(Trim(mErrMessage)) > 0 Then
                        MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
                    End If
                End If

                mQuery = "update ictran set "
                mQuery += "vochdate='" & Format(vochdate.Value, sDtFmtSave).ToString & "',"
                If IsDBNull(DataGridView1.Rows(irow).Cells("locacode").Value) Then
                    mQuery += "locacode='01',"
                Else
                    mQuery += "locacode='" & DataGridView1.Rows(irow).Cells("locacode").Value & "',"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("itemcode").Value) Then
                    mQuery += "itemcode='',"
                Else
                    mQuery += "itemcode='" & DataGridView1.Rows(irow).Cells("itemcode").Value & "',"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("itemdesc").Value) Then
                    mQuery += "itemdesc='',"
                Else
                    mQuery += "itemdesc='" & DataGridView1.Rows(irow).Cells("itemdesc").Value & "',"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("itemdesc").Value) Then
                    mQuery += "remarks='',"
                Else
                    mQuery += "remarks='" & DataGridView1.Rows(irow).Cells("itemdesc").Value & "',"
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("qty").Value) Then
                    mQuery += "qty=0,"
                Else
                    mQuery += "qty=" & Val(DataGridView1.Rows(irow).Cells("qty").Value) & ","
                End If
                If IsDBNull(DataGridView1.Rows(irow).Cells("pkngunit").Value) Then
                    mQuery += "pkngunit='',"
                Else
                    mQuery += "pkngunit='" & DataGridView1.Rows(irow).Cells("pkngunit").Value & "',"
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
                mQuery += "where brancode=" & sBranCode & " and vochtype='" & Trim(vochtype.Text) & "' "
                mQuery += "and vochno='" & Trim(vochno.Text) & "' "
                mQuery += "and tranno=" & mtranno & " "

                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                If Len(Trim(mErrMessage)) > 0 Then
                    MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
                End If
            End If
        Next
    End If

    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "Delete From ICTRAN Where iscancel=1 and brancode=" & sBranCode & " and vochtype='" & vochtype.Text & "' "
        mQuery += "and vochno='" & vochno.Text & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If


    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "update ictran set netamnt=(isnull(amount,0)-isnull(discamnt,0))+isnull(staxamnt,0) "
        mQuery += "Where brancode=" & sBranCode & " and vochtype='" & vochtype.Text & "' "
        mQuery += "and vochno='" & vochno.Text & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "update gltran set iscancel=1 Where brancode=" & sBranCode & " and vochtype='" & vochtype.Text & "' "
        mQuery += "and vochno='" & vochno.Text & "' "
        mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If
    If Len(Trim(mErrMessage)) <= 0 Then
        mQuery = "Delete From gltran Where iscancel=1 and brancode=" & sBranCode & " and vochtype='" & vochtype.Text & "' "
        mQuery += "and vochno='" & vochno.Text & "' "
        txtMessage.Text = exec_sql(dsnCompType, dsnCompStr, mQuery)
        If Len(Trim(mErrMessage)) > 0 Then
            MsgBox(mErrMessage & " {" & mQuery & "}") : Exit Sub
        End If
    End If

    If Len(Trim(mErrMessage)) > 0 Then
        misErrors += 1 : txtMessage.Text = mErrMessage
        MsgBox("Saving Failed ...... " & Trim(mErrMessage))
    Else
        mCurrDate = vochdate.Value
        AddMode = VariantType.Empty : CurRec = VariantType.Null
        RefrForm()
        ActiForm()
    End If

End Sub

Private Sub cmdrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRev.Click

    CurRec = VariantType.Empty : AddMode = VariantType.Empty
    InitReco()
End Sub

Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCopy.Click
    vochno.Text = "**NEW**"
    vochdate.Value = mCurrDate
    sordno.Text = ""
    CurRec = VariantType.Empty : AddMode = VariantType.Null : ActiForm()
End Sub

#Region " Windows Form Designer generated code "

#End Region

End Class
