' Contract asking an object whether a given bar button should be enabled.
Imports System.Windows.Forms
Namespace GridUtilities

Public Interface IContextEnableObject
    Function ShouldEnableButton(ByVal button As DevExpress.XtraBars.BarButtonItem)
End Interface
End Namespace
