''' <summary>The module's entry and the shared data layer that every job rests on.</summary>
Public Class ModuleTests
    <Fact>
    Public Sub EntryReadsTheTagsAndShowsTheFormUntilCloseIsClicked()
        ' Opening and disposing a form only sets the shared values and empties the tables.
        OpenForm().Dispose()
        Dim tags = "<CTYPE>MYSQL</CTYPE><CSTR>" & ConnStr & "</CSTR><CID>1</CID><BID>1</BID><UID>CLERK</UID>" &
                   "<MDES>Sales Quotation</MDES><FPAR></FPAR><YID>2026</YID><ACCESS>AE</ACCESS>"
        Dim printable = True
        ' Execute shows the form modally, so the test answers it: it reads the print button, then
        ' clicks Close.
        Dim said = Answering(Sub() Assert.Equal("", New clsMain().Execute(tags, "FORM")),
                             CType(Sub(dlg As Form)
                                       ' With rights "AE" the first print is expected to be
                                       ' locked.
                                       printable = CType(dlg, OEUpdtSQT).cmdPrvw1.Enabled
                                       CType(dlg, OEUpdtSQT).cmdExt.PerformClick()
                                   End Sub, Action(Of Form)))
        ' The one window said is the form, captioned from MDES.
        Assert.Equal("Sales Quotation", said.Single())
        Assert.False(printable)
        ' The company name is read from the company row whose compcode is 1.
        Assert.Equal({"CLERK", "1", "2026", "Sample Trading Co."}, {sUserId, sBranCode, sYearId, sCompName})
    End Sub

    <Fact>
    Public Sub StatementsGiveNothingOrTheirErrorText()
        OpenForm().Dispose()
        Dim insert = "insert into glmast(brancode,vochtype,vochno) values(@p0,@p1,@p2)"
        Assert.Equal("", exec_sql(dsnCompType, dsnCompStr, insert, 1, "QT", "X1"))
        ' The same key again fails, and exec_sql returns the server's message instead of throwing.
        Assert.Contains("Duplicate", exec_sql(dsnCompType, dsnCompStr, insert, 1, "QT", "X1"))
        ' A failing query gives an empty table, not Nothing.
        Assert.Equal(0, getdata(dsnCompType, dsnCompStr, "select nothing from nowhere").Rows.Count)
    End Sub

    <Fact>
    Public Sub NextDocumentNumberCountsEachBranchTypeAndPrefixOnItsOwn()
        OpenForm().Dispose()
        ' With no matching rows, ifnull(max(vochsuff),0)+1 gives 1.
        Assert.Equal(1.0, GLGetNextDocNo("QT", "glmast", "2612"))
        Assert.Equal("", exec_sql(dsnCompType, dsnCompStr, "insert into glmast(brancode,vochtype,vochno,vochpref,vochsuff) values " &
            "(1,'QT','26120007','2612',7),(1,'QT','26110002','2611',2),(2,'QT','26120009','2612',9),(1,'SO','26120011','2612',11)"))
        ' Of the four rows only branch 1, QT, prefix 2612 counts, so 7 + 1 = 8; the higher serials
        ' of branch 2 and of SO are ignored.
        Assert.Equal(8.0, GLGetNextDocNo("QT", "glmast", "2612"))
        ' Prefix 2611 has serial 2, so 3.
        Assert.Equal(3.0, GLGetNextDocNo("QT", "glmast", "2611"))
    End Sub
End Class
