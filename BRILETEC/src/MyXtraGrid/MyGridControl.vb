Namespace MyXtraGrid
    ''' <summary>
    ''' The grid that host forms place with MyGridView as its main view; it works as a plain grid.
    ''' </summary>
    Public Class MyGridControl
        Inherits DevExpress.XtraGrid.GridControl
    End Class

    Public Class MyGridView
        Inherits DevExpress.XtraGrid.Views.Grid.GridView
    End Class
End Namespace
