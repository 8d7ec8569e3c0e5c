Imports MySql.Data.MySqlClient
Imports System.Text.RegularExpressions

''' <summary>
''' What every module of the system shares: the values clsMain reads from the tagged string, the
''' company's details, and the data layer. Connections go to MariaDB through MySql.Data.
''' </summary>
Public Module modGlobal
    Public dsnCompType As String, dsnCompStr As String
    Public sCompCode As String, sBranCode As String, sUserId As String, sYearId As String, sAccess As String
    Public mstrPass As String
    Public sLoginOk As Boolean
    Public sItemCtrlCode As String = ""
    Public sCompName, sCompaddr, sComptelno, sCompemailid, sCompgstno, sCompntnno As String
    Public Const sDtFmtSave As String = "yyyy-MM-dd"
    Public Const sDtFmtSaveTm As String = "yyyy-MM-dd HH:mm:ss"

    ''' <summary>
    ''' New SQL passes its values as @p0, @p1, ... The given SQL uses the two-argument isnull, which
    ''' MariaDB calls ifnull.
    ''' </summary>
    Private Function NewCommand(ByVal conn As MySqlConnection, ByVal mSql As String, ByVal mParams() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(Regex.Replace(mSql, "\bisnull\(", "ifnull(", RegexOptions.IgnoreCase), conn)
        For i As Integer = 0 To mParams.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, mParams(i))
        Next
        Return cmd
    End Function

    ''' <summary>Runs a statement: "" when it worked, else the error's text.</summary>
    Public Function exec_sql(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String, ByVal ParamArray mParams() As Object) As String
        Try
            Using conn As New MySqlConnection(mConnStr)
                conn.Open()
                NewCommand(conn, mSql, mParams).ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>The rows of a query; an empty table, never Nothing, when it fails.</summary>
    Public Function getdata(ByVal mType As String, ByVal mConnStr As String, ByVal mSql As String, ByVal ParamArray mParams() As Object) As DataTable
        Dim dt As New DataTable
        Try
            Using conn As New MySqlConnection(mConnStr)
                Call New MySqlDataAdapter(NewCommand(conn, mSql, mParams)).Fill(dt)
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message & " {" & mSql & "}")
        End Try
        Return dt
    End Function

    Public Function check_tranexist(ByVal mType As String, ByVal mConnStr As String, ByVal mTable As String, ByVal mCond As String, ByVal ParamArray mParams() As Object) As Boolean
        Return getdata(mType, mConnStr, "select 1 from " & mTable & " where " & mCond & " limit 1", mParams).Rows.Count > 0
    End Function

    ''' <summary>The next serial of this branch's documents of a type and prefix: 1 for the first.</summary>
    Public Function GLGetNextDocNo(ByVal mVochType As String, ByVal mTable As String, ByVal mPrefix As String) As Double
        Dim myDT As DataTable = getdata(dsnCompType, dsnCompStr, "select ifnull(max(vochsuff),0)+1 from " & mTable & " where brancode=@p0 and vochtype=@p1 and vochpref=@p2", sBranCode, mVochType, mPrefix)
        Return Val(myDT.Rows(0)(0))
    End Function

    Public Function calcDiv(ByVal mDividend As Double, ByVal mDivisor As Double) As Double
        If mDivisor = 0 Then Return 0
        Return mDividend / mDivisor
    End Function

    ''' <summary>
    ''' A modal pick list of the records of a help code, mCond added to its filter when given. Gives
    ''' the chosen row's mRetField, or mValue when it is closed without a choice.
    ''' </summary>
    Public Function HelpShow(ByVal mHelpCode As String, ByVal mFormName As String, ByVal mValue As String, ByVal mRetField As String, ByVal mCond As String) As String
        Dim mSql As String
        Select Case UCase(mHelpCode)
            Case "CUSTCODE"
                mSql = "select acctcode,acctdesc,address,telno from oecustomers where 1=1"
            Case "LOCACODE"
                mSql = "select locacode,locadesc from icloca where (iscancel is null or iscancel<=0) and (inactive is null or inactive<=0)"
            Case "ITEMCODE"
                mSql = "select itemcode,itemdesc,packsize,pkngunit from icitems where (iscancel is null or iscancel<=0) and (inactive is null or inactive<=0)"
            Case Else
                Return mValue
        End Select
        If Len(Trim(mCond)) > 0 Then mSql &= " and " & mCond
        Dim frm As New Form With {.Name = "HelpShow", .Text = mHelpCode, .Width = 600, .Height = 400, .StartPosition = FormStartPosition.CenterParent}
        Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .MultiSelect = False,
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .DataSource = getdata(dsnCompType, dsnCompStr, mSql)}
        Dim ok As New Button With {.Text = "&OK", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.OK}
        AddHandler grid.CellDoubleClick, Sub() frm.DialogResult = DialogResult.OK
        frm.Controls.Add(grid)
        frm.Controls.Add(ok)
        frm.AcceptButton = ok
        If frm.ShowDialog() = DialogResult.OK AndAlso grid.CurrentRow IsNot Nothing Then
            Return Convert.ToString(grid.CurrentRow.Cells(mRetField).Value)
        End If
        Return mValue
    End Function

    ''' <summary>
    ''' Loads another module, mName.dll from this program's folder, and calls its entry with the
    ''' tagged string: its answer, or the error's text.
    ''' </summary>
    Public Function ExecDLL(ByVal mName As String, ByVal mPass As String, ByVal mKind As String) As String
        Try
            Dim asm As Reflection.Assembly = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, mName & ".dll"))
            Dim entry As Object = Activator.CreateInstance(asm.GetTypes().First(Function(t) t.Name = "clsMain"))
            Return entry.Execute(mPass, mKind)
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Module
