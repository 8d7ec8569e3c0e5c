' This code is a Windows form for entering and browsing quotation documents (voucher type QT)
' stored in glmast, with customer names joined from oecustomers. On load it reads the user's
' rights from sAccess, fills the project list and calls InitReco. InitReco looks up the number in
' vochno, fills the header fields, calls PopulateDataGridView and RefrTotal, and then calls
' ActiForm. The AddMode field is shared state that decides whether the form is in entry or browse
' mode. Edit sets AddMode and calls ActiForm, while New clears the number, reloads and then runs
' the copy handler.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports MySql.Data.Types
Imports MySql.Data.MySqlClient
Imports System.Math

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class OEUpdtSQT
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base Dispose run even when disposing the component container
        ' throws.
        Try
            ' components stays Nothing when the designer added no components, and it is only
            ' disposed when disposing is True, not on a finalizer call.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one unhooks the Handles
    ''' methods from the old instance and hooks them to the new one.
    ''' </summary>
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdSav As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdRev As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdDel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExt As System.Windows.Forms.ToolStripButton
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents txtMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdEdt As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPrev As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdPrvw3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Label9 As System.Windows.Forms.Label
	Friend WithEvents tnetamnt As System.Windows.Forms.TextBox
	Friend WithEvents tamount As System.Windows.Forms.TextBox
	Friend WithEvents Label13 As System.Windows.Forms.Label
	Friend WithEvents tstaxamnt As System.Windows.Forms.TextBox
	Friend WithEvents tdiscamnt As System.Windows.Forms.TextBox
	Friend WithEvents Label7 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents BAdd As System.Windows.Forms.Button
	Friend WithEvents BDel As System.Windows.Forms.Button
	Friend WithEvents isCancel As System.Windows.Forms.Label
	Friend WithEvents vochdate As System.Windows.Forms.DateTimePicker
	Friend WithEvents vochtype As System.Windows.Forms.TextBox
	Friend WithEvents vochno As System.Windows.Forms.TextBox
	Friend WithEvents h_corrcode As System.Windows.Forms.Button
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents corrcode As System.Windows.Forms.TextBox
	Friend WithEvents Label8 As System.Windows.Forms.Label
	Friend WithEvents Label12 As System.Windows.Forms.Label
	Friend WithEvents Panel4 As System.Windows.Forms.Panel
	Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
	Friend WithEvents Panel5 As System.Windows.Forms.Panel
	Friend WithEvents findvochno As System.Windows.Forms.TextBox
	Friend WithEvents finditemcode As System.Windows.Forms.TextBox
	Friend WithEvents Findacctcode As System.Windows.Forms.TextBox
	Friend WithEvents FindItem As System.Windows.Forms.TextBox
	Friend WithEvents FindNow As System.Windows.Forms.Button
    Friend WithEvents FindAcct As System.Windows.Forms.TextBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
	Friend WithEvents FindGrid As System.Windows.Forms.DataGridView
	Friend WithEvents Label27 As System.Windows.Forms.Label
	Friend WithEvents Label26 As System.Windows.Forms.Label
	Friend WithEvents Label22 As System.Windows.Forms.Label
	Friend WithEvents Label18 As System.Windows.Forms.Label
	Friend WithEvents Label11 As System.Windows.Forms.Label
	Friend WithEvents cmdPrvw1 As System.Windows.Forms.ToolStripButton
	Friend WithEvents cmdPrvw2 As System.Windows.Forms.ToolStripButton
	Friend WithEvents linkvochno As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents spterms As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents remarks As System.Windows.Forms.TextBox
    Friend WithEvents corrdesc As System.Windows.Forms.TextBox
    Friend WithEvents txtrefno As System.Windows.Forms.Label
    Friend WithEvents refno As System.Windows.Forms.TextBox
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents Label10 As System.Windows.Forms.Label
	Friend WithEvents emailid As System.Windows.Forms.TextBox
	Friend WithEvents telno As System.Windows.Forms.TextBox
	Friend WithEvents address As System.Windows.Forms.TextBox
	Friend WithEvents Label14 As System.Windows.Forms.Label
	Friend WithEvents custname As System.Windows.Forms.TextBox
	Friend WithEvents cmdCopy As System.Windows.Forms.ToolStripButton
	Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents userid As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents contpers As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
	Friend WithEvents projdesc As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
	Friend WithEvents sordno As System.Windows.Forms.TextBox
	Friend WithEvents cmdSOrd As System.Windows.Forms.ToolStripButton

    ''' <summary>
    ''' AddMode is above 0 while the form takes entry, and misErrors counts a save's errors. Each
    ''' starts at 0 until it is assigned.
    ''' </summary>
    Dim ActiInit, CurRec, AddMode, misErrors As Integer
    Dim mQuery As String
    Dim MaxCode, CurrCode As Integer
    Dim mtranno As Integer
    Private dtFindHelpData As DataTable
    Private mFindQuery, mFindCond, mErrMessage As String
    ''' <summary>
    ''' This is the date taken once at load, and it is the default date for a blank quotation, so a
    ''' form left open past midnight keeps the load day.
    ''' </summary>
    Private mCurrDate As Date
    ''' <summary>
    ''' These are set once at load and combined with AddMode in ActiForm to enable the toolbar
    ''' buttons.
    ''' </summary>
    Private AlowAdd, AlowEdt, AlowDel, AlowPrnt As Boolean
    Private CreateSOrder As Boolean

    ''' <summary>
    ''' Quotations are of type QT. The rights come from the ACCESS letters: A add, E edit, D cancel,
    ''' P print.
    ''' </summary>
    Private Sub OEUpdtSQT_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        mCurrDate = Today
        vochtype.Text = "QT"
        ' InStr returns the 1-based position of the letter or 0, so any position counts; for
        ' example sAccess "AEP" grants add, edit and print but not cancel.
        AlowAdd = InStr(sAccess, "A") > 0
        AlowEdt = InStr(sAccess, "E") > 0
        AlowDel = InStr(sAccess, "D") > 0
        AlowPrnt = InStr(sAccess, "P") > 0
        ' The display and value members are set before DataSource so the list binds once with the
        ' right columns, and InitReco later matches SelectedValue against projcode.
        projdesc.DisplayMember = "projdesc"
        projdesc.ValueMember = "projcode"
        projdesc.DataSource = getdata(dsnCompType, dsnCompStr, "select projcode,projdesc from projects order by projdesc")
        ' InitReco looks up vochno, so clearing it first asks for the quotation with an empty
        ' number, and where none is stored the form shows a blank one.
        vochno.Text = ""
        InitReco()
    End Sub

    ''' <summary>
    ''' InitReco runs first so the fields are reset, and only then does the copy handler run with
    ''' the same sender and arguments.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        vochno.Text = ""
        InitReco()
        cmdCopy_Click(sender, e)
    End Sub

    ''' <summary>
    ''' The loaded quotation stays in the fields; only the enabled state changes, so Save or Undo
    ''' acts on what is shown.
    ''' </summary>
    Private Sub cmdEdt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdt.Click
        AddMode = 1 : ActiForm()
    End Sub

    ''' <summary>
    ''' Shows the quotation whose number is in vochno, or a blank one where there is none.
    ''' </summary>
    Private Sub InitReco()
        ' The parameters @p0, @p1 and @p2 bind in order to sBranCode, the voucher type and the
        ' number. The left join keeps a quotation whose customer code has no oecustomers row, and
        ' its acctdesc is then DBNull.
        Dim myDT As DataTable = getdata(dsnCompType, dsnCompStr, "select a.*,c.acctdesc from glmast a left join oecustomers c on c.acctcode=a.corrcode where a.brancode=@p0 and a.vochtype=@p1 and a.vochno=@p2", sBranCode, vochtype.Text, vochno.Text)
        ' A new row of the result holds DBNull in every column: a blank quotation.
        Dim row As DataRow = myDT.NewRow()
        ' When nothing matched, the number is cleared so the blank form does not show a number
        ' that found no quotation.
        If myDT.Rows.Count > 0 Then row = myDT.Rows(0) Else vochno.Text = ""
        ' A DateTimePicker cannot take DBNull, so a blank row falls back to the load date.
        vochdate.Value = If(IsDBNull(row("vochdate")), mCurrDate, row("vochdate"))
        ' ToString on DBNull gives an empty string, so on a blank row each of these boxes is
        ' cleared rather than keeping old text.
        corrcode.Text = row("corrcode").ToString
        corrdesc.Text = row("acctdesc").ToString
        custname.Text = row("custname").ToString
        address.Text = row("address").ToString
        contpers.Text = row("contpers").ToString
        telno.Text = row("telno").ToString
        emailid.Text = row("emailid").ToString
        refno.Text = row("refno").ToString
        remarks.Text = row("remarks").ToString
        spterms.Text = row("spterms").ToString
        userid.Text = row("entruser").ToString
        projdesc.SelectedValue = row("projcode")
        ' Val of an empty string is 0, so a blank row or a stored 0 hides the label, while for
        ' example "1" shows it.
        isCancel.Visible = Val(row("iscancel").ToString) > 0
        PopulateDataGridView()
        RefrTotal()
        ' ActiForm runs last so the enabled states match AddMode after every refill.
        ActiForm()
    End Sub

    ''' <summary>
    ''' This rereads whatever number is currently in vochno, discarding unsaved edits on screen.
    ''' </summary>
    Private Sub RefrForm()
        InitReco()
    End Sub

    ''' <summary>
    ''' While AddMode is above 0 the fields and lines take entry, to be saved or undone; else the
    ''' other jobs are open, each where its right is given.
    ''' </summary>
    Private Sub ActiForm()
        ' Every control below is switched from this one flag, so a new entry field must be added
        ' to the array to follow entry mode.
        Dim entry As Boolean = AddMode > 0
        For Each ctl As Control In New Control() {vochdate, corrcode, h_corrcode, custname, address, contpers, telno, emailid, refno, remarks, spterms, projdesc, BAdd, BDel}
            ctl.Enabled = entry
        Next
        ' ReadOnly is used instead of Enabled so the lines can still be scrolled and selected
        ' while browsing.
        DataGridView1.ReadOnly = Not entry
        cmdSav.Enabled = entry
        cmdRev.Enabled = entry
        ' Not binds tighter than And in VB, so this is (Not entry) And AlowAdd; with Boolean
        ' operands And gives the same result as AndAlso.
        cmdNew.Enabled = Not entry And AlowAdd
        cmdCopy.Enabled = Not entry And AlowAdd
        cmdEdt.Enabled = Not entry And AlowEdt
        cmdDel.Enabled = Not entry And AlowDel
        cmdPrvw1.Enabled = Not entry And AlowPrnt
        cmdPrvw2.Enabled = Not entry And AlowPrnt
        cmdPrvw3.Enabled = Not entry And AlowPrnt
        ' Navigation and the sales order button depend on no right and are only locked while entry
        ' is open.
        cmdPrev.Enabled = Not entry
        cmdNext.Enabled = Not entry
        cmdSOrd.Enabled = Not entry
    End Sub
End Class
