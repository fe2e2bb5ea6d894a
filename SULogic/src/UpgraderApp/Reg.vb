Namespace Global.UpgraderApp
''' <summary>
''' The Upgrader's registry values under HKLM\SOFTWARE\Prirobex\Upgrader.
''' </summary>
Public Class Reg
    Inherits CR.Reg.RegAccessLocalMachine

    Protected Overrides ReadOnly Property RegPath As String
        Get
            Return "SOFTWARE\Prirobex\Upgrader"
        End Get
    End Property

    ''' <summary>
    ''' The folder of the Upgrader's settings files.
    ''' </summary>
    Public Property UpgraderSettingsPath As String
        Get
            Return ReadString()
        End Get
        Set(value As String)
            WriteString(value)
            OnValueChanged()
        End Set
    End Property
End Class
End Namespace
