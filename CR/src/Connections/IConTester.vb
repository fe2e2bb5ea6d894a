' Declares connection openers that take connection data and return a ConResult. IApplicationInit
' adds database setup, its own connection data, and start and close hooks.
Namespace Connections
Public Interface IConTester
    Function OpenConnection(cd As IConnectionData) As ConResult
End Interface
Public Interface IConIndexTester
    Function OpenTestConnection(cd As IConnectionDataIndex) As ConResult
End Interface
Public Interface IApplicationInit
    Inherits IConTester
    Sub InitDataBase()
    ReadOnly Property cd As IConnectionData
    Sub OnAppStart()
    Sub OnAppClose()
End Interface
End Namespace
