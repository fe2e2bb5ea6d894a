Namespace CommPort
''' <summary>
''' The settings of a serial (COM) port; ICommPortSettingswithRW adds a receive buffer length and a read/write timeout.
''' </summary>
Public Interface ICommPortSettings
End Interface

End Namespace
