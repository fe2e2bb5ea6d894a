''' <summary>
''' Example host of the BRILETEC date controls: a form with a DateControl and a DateFinder, whose
''' period and start-day menus sit on the form's bars.
''' </summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        ' DateFinder keeps its dates in this folder; DateControl keeps StartEndTimes.xml in the
        ' working directory.
        BRILETEC.DateFinder.SetSerialPath(IO.Path.Combine(Application.StartupPath, "DateFinder"))
        Application.Run(New DatesForm)
    End Sub
End Module
