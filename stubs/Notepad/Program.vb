' Stand-in for Windows' Notepad, a host program that Linux/Mono lacks: the Upgrader's "Open In Notepad" buttons
' call Process.Start("notepad.exe", file). It shows the file's text in an editable box; Save (Ctrl+S) writes the
' text back to the file, creating it if it is missing. As Notepad does, it takes its whole argument line as the path.
' Usage: mono notepad.exe FILE
Imports System.IO

Module Program

    Sub Main(args As String())
        Dim file = String.Join(" ", args).Trim().Trim(""""c)
        Dim box As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill,
            .Font = New Font(FontFamily.GenericMonospace, 10), .Text = If(IO.File.Exists(file), IO.File.ReadAllText(file), "")}
        Dim form As New Form With {.Text = file & " - Notepad", .Width = 800, .Height = 600}
        Dim save As New ToolStripMenuItem("&Save", Nothing, Sub() IO.File.WriteAllText(file, box.Text)) With {.ShortcutKeys = Keys.Control Or Keys.S}
        Dim menu As New MenuStrip
        menu.Items.Add(New ToolStripMenuItem("&File", Nothing, save))
        form.Controls.Add(box)
        form.Controls.Add(menu)
        form.MainMenuStrip = menu
        Application.Run(form)
    End Sub
End Module
