' Stand-in for Crystal Reports' ReportDocument: it keeps the data and the parameter values it is
' given, so that CrystalReportViewer can show them. It renders nothing.
Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Friend DataSource As DataTable
        Friend ParameterValues As New SortedDictionary(Of Integer, Object)

        Public Sub SetDataSource(ByVal dataTable As DataTable)
            DataSource = dataTable
        End Sub

        Public Sub SetParameterValue(ByVal index As Integer, ByVal value As Object)
            ParameterValues(index) = value
        End Sub
    End Class
End Namespace
