Imports CrystalDecisions.CrystalReports.Engine

' The quotation's three print layouts, chosen by RefrPrnt.
Public Class OEPrntSQTAA
    Inherits ReportDocument
End Class

Public Class OEPrntSQTSurv
    Inherits ReportDocument
End Class

Public Class OEPrntSQTLH
    Inherits ReportDocument
End Class
