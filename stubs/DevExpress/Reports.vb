' Stand-in for DevExpress.XtraReports.UI and DevExpress.XtraTreeList, written from the designer
' calls in BRILETEC (a report with three empty bands, a tree list on a sample form).

Namespace XtraReports.UI
    Public Class Band
        Inherits Component

        Public Property Name As String
        Public Property Height As Single
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class TopMarginBand
        Inherits Band
    End Class

    Public Class BottomMarginBand
        Inherits Band
    End Class

    Public Class BandCollection
        Inherits System.Collections.ObjectModel.Collection(Of Band)

        Public Sub AddRange(bands As Band())
            For Each b In bands
                Add(b)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Only holds its bands; unlike DevExpress, nothing here lays out, previews or prints a report.
    ''' </summary>
    Public Class XtraReport
        Inherits Component
        Implements ISupportInitialize

        Public ReadOnly Property Bands As New BandCollection

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace XtraTreeList
    Public Class TreeList
        Inherits TreeView
        Implements ISupportInitialize

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
