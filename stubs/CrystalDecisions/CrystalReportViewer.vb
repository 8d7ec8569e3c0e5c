' Stand-in for Crystal Reports' CrystalReportViewer: a control that shows its report's name and
' parameters above a grid of the report's data rows.
Imports CrystalDecisions.CrystalReports.Engine

Namespace CrystalDecisions.Windows.Forms
    Public Class CrystalReportViewer
        Inherits UserControl

        Private ReadOnly Heading As New Label With {.Name = "Heading", .Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly Rows As New DataGridView With {.Name = "Rows", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
        Private mReportSource As Object

        Public Sub New()
            Controls.Add(Rows)
            Controls.Add(Heading)
        End Sub

        Public Property ReportSource As Object
            Get
                Return mReportSource
            End Get
            Set(ByVal value As Object)
                mReportSource = value
                ' This stub takes only a ReportDocument: a report file path or Nothing, which
                ' Crystal's viewer accepts, make this setter throw.
                Dim report As ReportDocument = value
                Dim lines As New List(Of String) From {report.GetType().Name}
                For Each item In report.ParameterValues
                    lines.Add("Parameter " & item.Key & ": " & Convert.ToString(item.Value))
                Next
                Heading.Text = String.Join(Environment.NewLine, lines)
                Rows.DataSource = report.DataSource
            End Set
        End Property
    End Class
End Namespace
