' Stand-in for the Sales Order module: the same entry as every module of the system. It shows a
' window titled by MDES that lists each tag it was handed with its value.
Imports System.Text.RegularExpressions

Public Class clsMain
    Public Function Execute(ByVal mstrPass As String, ByVal mType As String) As String
        Dim frm As New Form With {.Width = 500, .Height = 300}
        Dim list As New ListBox With {.Name = "Tags", .Dock = DockStyle.Fill}
        For Each tag As Match In Regex.Matches(mstrPass, "<(\w+)>(.*?)</\1>")
            list.Items.Add(tag.Groups(1).Value & " = " & tag.Groups(2).Value)
            If tag.Groups(1).Value = "MDES" Then frm.Text = tag.Groups(2).Value
        Next
        frm.Controls.Add(list)
        frm.ShowDialog()
        Return ""
    End Function
End Class
