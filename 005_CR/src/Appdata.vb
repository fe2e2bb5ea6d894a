Public Class Appdata

    Sub jjshfdsikhd()

        Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData)


    End Sub


End Class
