''' <summary>
''' Holds one parameterless method that queries the local application data folder path.
''' </summary>
Public Class Appdata

    Sub GetLocalAppDataFolder()

        Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)


    End Sub


End Class
