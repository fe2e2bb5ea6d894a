Imports CR.Connections
Imports SQLLib.Serv

' The service DBFGen runs its commands through (the Region and Cust records are SQLLib.Tests' BpRecords.vb).

Public Class ExService
    Inherits SimpleExService
    Protected Overrides Function GetConData() As IConnectionData
        Return Db.Con
    End Function
End Class
