Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

#Region " Cancellation Document Codes "
    ''' <summary>
    ''' Cancelling marks the voucher's rows in ictran, gltran and glmast with iscancel=1, in that
    ''' order, and glmast also records the cancelling user and time. Nothing happens unless AddMode
    ''' holds its default value; otherwise the click only switches to TabPage1.
    ''' </summary>
    Private Sub cmdDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDel.Click
        TabControl1.SelectedTab = TabPage1
        If AddMode = Nothing Then
            Dim rs As Object = VB.MsgBox("Are You Sure, Cancel this document ?", VB.MsgBoxStyle.YesNo, "Question")
            If rs = VB.MsgBoxResult.Yes Then
                misErrors = Nothing
                mErrMessage = ""
                mQuery = "Update ictran set "
                mQuery = mQuery & "iscancel=1 "
                ' Single quotes in the voucher type and number are doubled so the values stay
                ' inside their SQL string literals.
                mQuery = mQuery & "Where brancode=" & sBranCode & " and vochtype='" & vochtype.Text.Replace("'", "''") & "' and vochno='" & vochno.Text.Replace("'", "''") & "' "
                mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)

                ' A blank or whitespace-only result from exec_sql counts as success. Any text
                ' skips the later updates, so a failure on ictran means gltran and glmast are not
                ' touched.
                If VB.Len(VB.Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update gltran set "
                    mQuery = mQuery & "iscancel=1 "
                    mQuery = mQuery & "Where brancode=" & sBranCode & " and vochtype='" & vochtype.Text.Replace("'", "''") & "' and vochno='" & vochno.Text.Replace("'", "''") & "' "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                End If
                If VB.Len(VB.Trim(mErrMessage)) <= 0 Then
                    mQuery = "Update glmast set "
                    mQuery = mQuery & "iscancel=1,"
                    mQuery = mQuery & "cancuser='" & sUserId & "',"
                    ' The cancellation time is written as text in the sDtFmtSaveTm format.
                    mQuery = mQuery & "cancdate='" & VB.Format(VB.Now, sDtFmtSaveTm) & "' "
                    mQuery = mQuery & "Where brancode=" & sBranCode & " and vochtype='" & vochtype.Text.Replace("'", "''") & "' and vochno='" & vochno.Text.Replace("'", "''") & "' "
                    mErrMessage = exec_sql(dsnCompType, dsnCompStr, mQuery)
                End If

                If VB.Len(VB.Trim(mErrMessage)) > 0 Then
                    misErrors = misErrors + 1
                    txtMessage.Text = mErrMessage
                    MsgBox("Cancellation Failed ...... " & VB.Trim(mErrMessage))
                    GoTo MyEnd:
                Else
                    MsgBox("Document Cancelled Seccessfully!")
                    ' On success vochno is cleared and AddMode and CurRec are reset before
                    ' InitReco runs, so InitReco is called with no voucher number.
                    vochno.Text = ""
                    AddMode = Nothing
                    CurRec = Nothing
                    InitReco()
                End If
            Else
                ' Answering No leaves the voucher and the form unchanged.
                GoTo MyEnd:
            End If
        End If

MyEnd:
    End Sub
#End Region

End Class
