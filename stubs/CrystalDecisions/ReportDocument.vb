' Stand-in for Crystal Reports' ReportDocument: it keeps the data and the parameter values it is
' given, so that CrystalReportViewer can show them, until it is disposed. It renders nothing.
Namespace CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Inherits System.ComponentModel.Component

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
