''' <summary>
''' Example host of the BRILETEC date controls: a form with a DateControl and a DateFinder, whose
''' period and start-day menus sit on the form's bars.
''' </summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        ' DateControl keeps StartEndTimes.xml in the working directory, and DateFinder its dates in
        ' the folder given here: both beside the program.
        Environment.CurrentDirectory = Application.StartupPath
        BRILETEC.DateFinder.SetSerialPath(IO.Path.Combine(Application.StartupPath, "DateFinder"))
        Application.Run(New DatesForm)
    End Sub
End Module
