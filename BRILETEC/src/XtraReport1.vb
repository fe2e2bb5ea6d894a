' Declares a DevExpress report class with no members of its own.
Imports DevExpress.XtraReports.UI

Public Class XtraReport1
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
