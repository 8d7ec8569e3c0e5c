Imports System.Text.RegularExpressions

''' <summary>
''' The entry that the system's menu calls in each module it loads: it takes the tagged string,
''' sets the shared values, reads the company's details and shows the form.
''' </summary>
Public Class clsMain
    Public Function Execute(ByVal mstrPass As String, ByVal mType As String) As String
        dsnCompType = GetTag(mstrPass, "CTYPE")
        dsnCompStr = GetTag(mstrPass, "CSTR")
        sCompCode = GetTag(mstrPass, "CID")
        sBranCode = GetTag(mstrPass, "BID")
        sUserId = GetTag(mstrPass, "UID")
        sYearId = GetTag(mstrPass, "YID")
        sAccess = GetTag(mstrPass, "ACCESS")

        Dim myDT As DataTable = getdata(dsnCompType, dsnCompStr, "select * from company where compcode=@p0", sCompCode)
        If myDT.Rows.Count > 0 Then
            sCompName = myDT.Rows(0)("compname").ToString
            sCompaddr = myDT.Rows(0)("compaddr").ToString
            sComptelno = myDT.Rows(0)("comptelno").ToString
            sCompemailid = myDT.Rows(0)("compemailid").ToString
            sCompgstno = myDT.Rows(0)("compgstno").ToString
            sCompntnno = myDT.Rows(0)("compntnno").ToString
        End If

        Dim frm As New OEUpdtSQT
        frm.Text = GetTag(mstrPass, "MDES")
        frm.ShowDialog()
        Return ""
    End Function

    Private Function GetTag(ByVal mstrPass As String, ByVal mTag As String) As String
        Return Regex.Match(mstrPass, "<" & mTag & ">(.*?)</" & mTag & ">", RegexOptions.Singleline).Groups(1).Value
    End Function
End Class
