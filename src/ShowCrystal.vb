''' <summary>The window that shows a printout.</summary>
Public Class ShowCrystal
    Inherits Form

    ''' <summary>
    ''' Docked to fill, the viewer resizes with the window and covers it whole.
    ''' </summary>
    Friend CrystalReportViewer1 As New CrystalDecisions.Windows.Forms.CrystalReportViewer With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Print Preview"
        Size = New Size(900, 600)
        Controls.Add(CrystalReportViewer1)
    End Sub
End Class
