' Stand-in for Windows Explorer, a host program that Linux/Mono lacks: the Upgrader's Explore and Open Directory
' buttons call Process.Start("explorer.exe", "/n, /e, folder"). It shows a window listing the folder's
' sub-folders and files. The folder is the argument line after the leading "/n," and "/e," switches, taken whole.
' Usage: mono explorer.exe /n, /e, FOLDER
Imports System.IO
Imports System.Text.RegularExpressions

Module Program

    Sub Main(args As String())
        Dim folder = Regex.Replace(String.Join(" ", args), "^(\s*/\w+,)*", "").Trim().Trim(""""c)
        Dim list As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
        If Directory.Exists(folder) Then
            For Each d In Directory.GetDirectories(folder).OrderBy(Function(x) x)
                list.Items.Add("[" & Path.GetFileName(d) & "]")
            Next
            For Each f In Directory.GetFiles(folder).OrderBy(Function(x) x)
                list.Items.Add(Path.GetFileName(f))
            Next
        Else
            list.Items.Add("The folder was not found.")
        End If
        Dim form As New Form With {.Text = folder, .Width = 600, .Height = 450}
        form.Controls.Add(list)
        Application.Run(form)
    End Sub
End Module
