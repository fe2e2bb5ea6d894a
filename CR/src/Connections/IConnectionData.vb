Namespace Connections

    ''' <summary>
    ''' Server, database and login settings, or a DSN, for reaching a database.
    ''' </summary>
    Public Interface IConnectionData

        ''' <summary>
        ''' Get Or set the password
        ''' </summary>
        Property Password As String

        ''' <summary>
        ''' When true, the Windows account is used for login.
        ''' </summary>
        Property UseWindowsAuthentication As Boolean

        ''' <summary>
        ''' Get Or set the User Id
        ''' </summary>
        Property User_Id As String

        ''' <summary>
        ''' Get Or set the server name
        ''' </summary>
        Property ServerName As String

        ''' <summary>
        ''' Get Or set the DatabaseName
        ''' </summary>
        Property Database As String
        Property DSN As String
    End Interface
    Public Interface IConnectionDataIndex
        Inherits IConnectionData

        ''' <summary>
        ''' Index tells several connection entries apart.
        ''' </summary>
        Property Index As Integer

    End Interface
    Public Interface IConnectionDataIndexandSQLSVName
        Inherits IConnectionDataIndex

        Property SQLServiceName As String

    End Interface
End Namespace
