' Declares the handler signature for events carrying ShowGroupFooterEventArgs.
Namespace HideableGroupRowFooters

Public Delegate Sub ShowGroupFooterEventHandler(ByVal sender As Object, ByVal e As ShowGroupFooterEventArgs)
End Namespace
