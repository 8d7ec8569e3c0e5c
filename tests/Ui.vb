Imports System.Reflection

' The form and its dialogs are Windows Forms windows: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>What the tests share: the test database, the form as a user meets it, and answers to its dialogs.</summary>
Module Ui
    Public ReadOnly ConnStr As String = "Server=127.0.0.1;Port=3306;Database=sqt_test;Uid=sqt;Pwd=sqt;SslMode=None"

    ''' <summary>Empties the documents of the test database and opens the form for a user with these rights.</summary>
    Function OpenForm(Optional ByVal access As String = "AEDP") As OEUpdtSQT
        dsnCompType = "MYSQL" : dsnCompStr = ConnStr
        sCompCode = "1" : sBranCode = "1" : sUserId = "TESTER" : sYearId = "2026" : sAccess = access
        For Each table In {"glmast", "ictran", "gltran"}
            Assert.Equal("", exec_sql(dsnCompType, dsnCompStr, "delete from " & table))
        Next
        Dim frm As New OEUpdtSQT
        frm.Show()
        Return frm
    End Function

    Function Rows(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
        Return getdata(dsnCompType, dsnCompStr, sql, values)
    End Function

    ''' <summary>
    ''' Runs a job while answering the modal windows it opens, each in turn: a message box by the
    ''' button named, any other window by the test's own action, after which it is closed. Gives
    ''' what each window said: a message box's text, else its caption.
    ''' </summary>
    Function Answering(ByVal job As Action, ByVal ParamArray answers() As Object) As List(Of String)
        Dim pending As New Queue(Of Object)(answers)
        Dim said As New List(Of String)
        Dim failure As Exception = Nothing
        Dim waited As New Dictionary(Of Form, Integer)
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each dlg In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible).ToList()
                    ' One that was answered and is still open a second later is closed.
                    If seen.Contains(dlg) Then
                        waited(dlg) = If(waited.ContainsKey(dlg), waited(dlg), 0) + 1
                        If waited(dlg) = 20 Then dlg.Close()
                        Continue For
                    End If
                    seen.Add(dlg)
                    ' Mono draws a message box's text itself and keeps it in this field.
                    Dim text = dlg.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    said.Add(If(text Is Nothing, dlg.Text, text.GetValue(dlg)))
                    Dim answer = If(pending.Count > 0, pending.Dequeue(), Nothing)
                    Try
                        If TypeOf answer Is String Then
                            Find(Of Button)(dlg, Function(b) b.Text.Replace("&", "") = answer).PerformClick()
                        ElseIf answer IsNot Nothing Then
                            CType(answer, Action(Of Form))(dlg)
                        End If
                    Catch ex As Exception
                        failure = If(failure, ex)
                    End Try
                    If TypeOf answer IsNot String And dlg.DialogResult = DialogResult.None Then dlg.Close()
                Next
            End Sub
        timer.Start()
        Try
            job()
        Finally
            timer.Dispose()
        End Try
        If failure IsNot Nothing Then Throw New Exception("A dialog's answer failed", failure)
        Assert.Equal(answers.Length, said.Count)
        Return said
    End Function

    Function Find(Of T As Control)(ByVal parent As Control, Optional ByVal test As Func(Of T, Boolean) = Nothing) As T
        For Each ctl As Control In parent.Controls
            If TypeOf ctl Is T AndAlso (test Is Nothing OrElse test(ctl)) Then Return ctl
            Dim inner As T = Find(ctl, test)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>Types a value into a line's cell as a user does: the cell is edited, then left.</summary>
    Sub Enter(ByVal frm As OEUpdtSQT, ByVal row As Integer, ByVal column As String, ByVal value As String)
        With frm.DataGridView1
            .CurrentCell = .Rows(row).Cells(column)
            .BeginEdit(True)
            .EditingControl.Text = value
            .EndEdit()
        End With
    End Sub

    ''' <summary>Raises one of a control's events as Windows Forms does, through its protected On... method.</summary>
    Sub Raise(ByVal ctl As Control, ByVal onEvent As String, ByVal e As EventArgs)
        ctl.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(ctl, {e})
    End Sub

    ''' <summary>Chooses the row of a pick list whose first cell holds code, and takes it.</summary>
    Function Pick(ByVal code As String) As Action(Of Form)
        Return Sub(dlg)
                   Dim grid = Find(Of DataGridView)(dlg)
                   grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value.ToString = code).Cells(0)
                   Find(Of Button)(dlg).PerformClick()
               End Sub
    End Function
End Module
