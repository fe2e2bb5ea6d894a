' Starts explorer.exe with /n and /e so the given path opens in a new Explorer window with the
' folder tree.
Imports System.Diagnostics

Public Class ExplorerProcess


    Shared Sub openexplorer(path As String)
        Process.Start("explorer.exe", String.Format("/n, /e, {0}", path))
    End Sub


End Class
